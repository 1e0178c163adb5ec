Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace ErrorLog.List
    ''' <summary>
    ''' Builds every control, column and tab of the error log list, one filter per parameter of
    ''' usp_System_GetErrorLog. Written after AssetCheckIn.List's fields; "System" is the security group
    ''' the menu gates the screen with.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor can pass the screen's configuration to
        ''' Tabs.UseCustomKeyHandlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Header labels; the user info label's caption is read from WFSV.CurrentUser once, at
        ''' construction, and is not refreshed afterwards.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label
        ''' <summary>
        ''' Configuration.SetContentPanelVisibility switches this button between Enabled and
        ''' AccessDenied, and Configuration.SelectFirstFilter starts its tab-stop search just after
        ''' it.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button
        ''' <summary>
        ''' Starts with an empty caption; nothing in this file fills it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Holds the single GridTab; Configuration.Refresh branches on its SelectedTab being
        ''' "Grid".
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        ''' <summary>
        ''' DataBinder casts both date pickers to DateTimePicker and compares Value with the
        ''' MinValue and MaxValue set in the constructor, so changing that range changes what
        ''' Filters_IsValid accepts.
        ''' </summary>
        Public Property DateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property DateFromFilterDatePicker_Label As Labels.Label
        Public Property DateToFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property DateToFilterDatePicker_Label As Labels.Label
        ''' <summary>
        ''' Stays empty until DataBinder.RefreshMainFilters fills it from the error type data, using
        ''' ERRORTYPEID as the value and ERRORTYPENAME as the display text.
        ''' </summary>
        Public Property ErrorTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property ErrorTypeIDFilterComboBox_Label As Labels.Label
        ''' <summary>
        ''' DataBinder casts the Value of the three numeric boxes to Integer?, so an empty box is
        ''' passed to the data layer as Nothing.
        ''' </summary>
        Public Property ErrorNoFilterTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ErrorNoFilterTextBox_Label As Labels.Label
        ''' <summary>
        ''' The three free text boxes are passed to the data layer through CStr.
        ''' </summary>
        Public Property UserNameFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property UserNameFilterTextBox_Label As Labels.Label
        Public Property WebUserNameFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property WebUserNameFilterTextBox_Label As Labels.Label
        Public Property MajorVersionFilterTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property MajorVersionFilterTextBox_Label As Labels.Label
        Public Property MinorVersionFilterTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property MinorVersionFilterTextBox_Label As Labels.Label
        ''' <summary>
        ''' DataBinder reads IsChecked.GetValueOrDefault, so an unset state filters as False;
        ''' RefreshMainFilters checks it on first load.
        ''' </summary>
        Public Property IsErrorFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property IsErrorFilterCheckBox_Label As Labels.Label
        Public Property DBSearchTextFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Labels.Label
        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' All members are Shared, so one set of columns serves every Fields instance, and each new
        ''' Fields replaces the columns of any earlier one. The Grid is given this type rather than
        ''' an instance.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' DataBinder.Refresh_Grid adds DataColumns with these six names to each loaded table,
            ''' except COLUMN_ERRORBUTTON, so every loaded row starts valid, not deleted, unchanged
            ''' and unflagged.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            ''' <summary>
            ''' Built hidden, then set to Disabled by DataBinder when at least one error row is
            ''' merged into the grid, or to Hidden otherwise.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            ''' <summary>
            ''' The row key: the Grid is built with ERRORLOGID as its key field, and DataBinder
            ''' matches error rows to loaded rows by this column's name.
            ''' </summary>
            Public Shared Property ErrorLogID As Controls.Grids.GridColumn
            Public Shared Property ErrorTypeID As Controls.Grids.GridColumn
            Public Shared Property ErrorDateTime As Controls.Grids.GridColumn
            Public Shared Property ErrorTypeName As Controls.Grids.GridColumn
            Public Shared Property ErrorNo As Controls.Grids.GridColumn
            Public Shared Property ShortErrorText As Controls.Grids.GridColumn
            Public Shared Property EventName As Controls.Grids.GridColumn
            Public Shared Property FullUserName As Controls.Grids.GridColumn
            Public Shared Property WebUserName As Controls.Grids.GridColumn
            Public Shared Property FullVersionNo As Controls.Grids.GridColumn
            Public Shared Property ExecutionTime As Controls.Grids.GridColumn
            ''' <summary>
            ''' A button column whose clicks reach BusinessLogic.Grid_ButtonClick through the grid's
            ''' ButtonClick event.
            ''' </summary>
            Public Shared Property EditErrorLogButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Builds every control before returning, which is why Configuration.Initialise creates
        ''' Fields ahead of the Controller that wires them.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Error Log"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            Me.FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            Me.FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            Me.FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
            Me.FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' The only label here with a bold font and a custom yellow colour.
            Me.Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' These three labels are marked Ignore at design level, like the filter controls and
            ' their labels below.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore

            ' The name "Grid" must match the default tab passed to the TabStrip and the Select
            ' Case in Configuration.Refresh.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Error Log"}
            ' The same "System" group Configuration.Initialise checks before building the screen.
            Me.GridTab.ControlPermissions.SecurityGroup = "System"

            ' The captions name the filters as the BusinessLogic's messages do ('Error Date From' ...).
            Me.DateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.DateFromFilterDatePicker_Label = FilterLabel("Error Date From:")
            Me.DateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.DateToFilterDatePicker_Label = FilterLabel("Error Date To:")
            Me.ErrorTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ErrorTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ErrorTypeIDFilterComboBox_Label = FilterLabel("Error Type:")
            ' The range 0 to 2,000,000,000 fits under Integer's maximum of 2,147,483,647, so any
            ' accepted entry survives DataBinder's cast to Integer?.
            Me.ErrorNoFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "ErrorNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000}
            Me.ErrorNoFilterTextBox_Label = FilterLabel("Error No:")
            Me.UserNameFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "UserNameFilterTextBox", .IsFilter = True, .Height = 23}
            Me.UserNameFilterTextBox_Label = FilterLabel("User Name:")
            Me.WebUserNameFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "WebUserNameFilterTextBox", .IsFilter = True, .Height = 23}
            Me.WebUserNameFilterTextBox_Label = FilterLabel("Web User Name:")
            ' Both version boxes stop at 32767, the largest Short value.
            Me.MajorVersionFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "MajorVersionFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 32767}
            Me.MajorVersionFilterTextBox_Label = FilterLabel("Major Version:")
            Me.MinorVersionFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "MinorVersionFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 32767}
            Me.MinorVersionFilterTextBox_Label = FilterLabel("Minor Version:")
            Me.IsErrorFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {.Name = "IsErrorFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsErrorFilterCheckBox_Label = FilterLabel("Errors Only?:")
            Me.DBSearchTextFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox_Label = FilterLabel("Search Text:")
            ' The array is typed as BaseControl, so under Option Strict each of these ten filters
            ' must derive from it; their labels get the same Ignore setting inside FilterLabel.
            For Each filter As Controls.Base.BaseControl In New Controls.Base.BaseControl() {DateFromFilterDatePicker, DateToFilterDatePicker, ErrorTypeIDFilterComboBox, ErrorNoFilterTextBox, UserNameFilterTextBox, WebUserNameFilterTextBox, MajorVersionFilterTextBox, MinorVersionFilterTextBox, IsErrorFilterCheckBox, DBSearchTextFilterTextBox}
                filter.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Next

            ' The status columns are hidden text columns; the error button column is 21 wide and
            ' pinned on the left.
            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' Both ID columns are hidden number columns bound to the ErrorLog fields.
            Grid_Columns.ErrorLogID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.ErrorTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORTYPEID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' Shown with a two-digit day, abbreviated month name, four-digit year and 24-hour time
            ' with seconds, centred in a 140-wide column.
            Grid_Columns.ErrorDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORDATETIME, Controls.Grids.ColumnType.Text, "Error" & vbCrLf & "Date/Time", 140, designPermissionType:=PermissionType.Read, securityGroup:="System", textAlignment:=ContentAlignment.MiddleCenter, formatString:="dd MMM yyyy HH:mm:ss")
            Grid_Columns.ErrorTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORTYPENAME, Controls.Grids.ColumnType.Text, "Type", 80, designPermissionType:=PermissionType.Read, securityGroup:="System")
            ' Read as a .NET custom numeric pattern, this shows at least one digit and no group
            ' separators, so 0 shows as "0" and 12345 as "12345".
            Grid_Columns.ErrorNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORNO, Controls.Grids.ColumnType.Number, "Error No", 70, designPermissionType:=PermissionType.Read, securityGroup:="System", textAlignment:=ContentAlignment.MiddleRight, formatString:="################0")
            ' A width of Nothing leaves the Error and Event column widths to the grid.
            Grid_Columns.ShortErrorText = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.SHORTERRORTEXT, Controls.Grids.ColumnType.Text, "Error", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.EventName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.EVENTNAME, Controls.Grids.ColumnType.Text, "Event", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.FullUserName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.FULLUSERNAME, Controls.Grids.ColumnType.Text, "User", 110, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.WebUserName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.WEBUSERNAME, Controls.Grids.ColumnType.Text, "Web User", 90, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.FullVersionNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.FULLVERSIONNO, Controls.Grids.ColumnType.Text, "Version", 70, designPermissionType:=PermissionType.Read, securityGroup:="System")
            Grid_Columns.ExecutionTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ErrorLog.Fields.EXECUTIONTIME, Controls.Grids.ColumnType.Number, "Execution" & vbCrLf & "Time", 70, designPermissionType:=PermissionType.Read, securityGroup:="System", textAlignment:=ContentAlignment.MiddleRight, formatString:="################0")
            ' Pinned on the right, 29 wide, with ">>" as its caption, mirroring the filter panel's
            ' expand button caption.
            Grid_Columns.EditErrorLogButton = New Controls.Grids.GridColumn("GRID_EDITERRORLOGBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, True, securityGroup:="System")

            ' Built after every Grid_Columns property is assigned, since it is given the
            ' Grid_Columns type; a column assigned after this line would not be set when the Grid
            ' is created.
            Me.Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID, PermissionType.Ignore, False, False, True, False, False, False, "System", False, Nothing, Nothing, Nothing, False, False)
            ' "Grid" is the default tab that SelectDefaultTab returns to in
            ' Configuration.Initialise and Refresh.
            Me.Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' Must follow the TabStrip's creation and relies on _cfg, set at the top of the
            ' constructor.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

        ''' <summary>
        ''' Every filter label shares white text, the filter-label flag and an Ignore design
        ''' permission.
        ''' </summary>
        Private Shared Function FilterLabel(caption As String) As Labels.Label
            Dim label As New Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = caption}
            label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Return label
        End Function

    End Class

End Namespace

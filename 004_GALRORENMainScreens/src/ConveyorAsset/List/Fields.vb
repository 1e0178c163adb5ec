' Builds the controls for a list screen of re-sort API call records: header labels, a collapsible
' filter side panel with date-range, status and search-text filters, an export button, and a
' single-tab grid. Everything is created once in the constructor, in a fixed order. The grid's
' columns are Shared properties of the nested Grid_Columns structure, and all of them are assigned
' before the Grid is built from that structure's type. The tab, the export button, the grid and
' every captioned column carry the same security group string "API Calls". The TabStrip is created
' last and is the only consumer of the stored configuration.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Interfaces
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ConveyorAsset.List
''' <summary>
''' Only holds and initialises control objects; it attaches no event handlers and places nothing on
''' a form itself.
''' </summary>
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument and read only once, when the tab strip's custom key
    ''' handlers are set up at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' Header Panel
    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable and initialised to 6006 before the constructor body runs, so it already has a value
    ''' after construction unless a caller overwrites it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 6006
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab


    Public Property ExportReportButton As Button

    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    Public Property FilterConveyorStatusIDFilterComboBox As ComboBox
    Public Property FilterConveyorStatusIDFilterComboBox_Label As Label
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label

    ''' <summary>
    ''' Because these properties are Shared, each new Fields instance overwrites the same column
    ''' objects rather than getting its own set.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ entries are created below with no caption and PermissionType.None,
        ''' unlike the data columns, which get captions and read permission.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ConveyorAssetID As GridColumn

        ''' <summary>
        ''' Filled from the same status field that the status filter combo box works on; it is
        ''' created hidden, with no caption and no permission.
        ''' </summary>
        Public Shared Property FilterConveyorStatusID As GridColumn

        Public Shared Property IsNotSuccess As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property UniqueIdentifier As GridColumn
        Public Shared Property ModeName As GridColumn
        Public Shared Property AssetSerialNo As GridColumn
        Public Shared Property ShortErrorMessage As GridColumn
        Public Shared Property ShortWarningMessage As GridColumn
        ''' <summary>
        ''' A separator column whose name has no matching data field constant, unlike the data
        ''' columns around it.
        ''' </summary>
        Public Shared Property PreSeparator134240 As GridColumn
        Public Shared Property LaneNo As GridColumn
        Public Shared Property ConveyorStatusName As GridColumn

        ''' <summary>
        ''' A button column rather than a data column; it is built last because it takes the
        ''' IsNotSuccess column as an argument.
        ''' </summary>
        Public Shared Property EditConveyorAssetButton As GridColumn
    End Structure
    Public Property Grid As Grid

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Header Panel
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Re-Sort API Calls"}
        ' Created with no caption, so it shows nothing until some other code sets its text.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The user's display name and role are joined into the caption once, at construction, so a
        ' later change of current user is not reflected here.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' FilterSidePanel
        ' ------------------------------------------------------------------------------
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

        ' The collapse and expand buttons are separate controls, one for each state of the filter
        ' panel, each paired with its own "Filters" label above.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

        ' Under the WinForms mnemonic convention, the ampersand makes Alt+F trigger Filter and
        ' Alt+L trigger Clear; the export button below uses Alt+P the same way.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption, so no validation text shows until a message is assigned.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' ------------------------------------------------------------------------------
        ' TabPanel
        ' --------------------------------
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ' Only the filter labels, the validation label and the filter inputs get a design
        ' permission here; the header labels and buttons are left at their defaults.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' Grid Tabs
        ' --------------------------------
        GridTab = New Tab With {.Name = "Grid", .Caption = "Re-Sort API Calls"}
        ' The same "API Calls" group is given to the export button, the grid and each captioned
        ' column, so changing the group name means changing every one of these literals.
        GridTab.ControlPermissions.SecurityGroup = "API Calls"

        ' Export report button
        ExportReportButton = New Button With {.Caption = "Ex&port to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ' IsDataAction is set to False only on this button; the other buttons in this file leave
        ' that property at its default.
        ExportReportButton.ControlPermissions.SecurityGroup = "API Calls"

        ' Required, with the asterisk in its label caption marking this. Dates are shown day first
        ' (dd/MM/yyyy), and the limits are given as strings in that same day-first order.
        DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True,
            .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        DateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date From: *"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' Configured identically to the Date From picker. Nothing in this file checks that Date To
        ' falls on or after Date From.
        DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True,
            .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        DateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date To: *"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit
        ' Not marked required, which is why its label has no asterisk. Its items are not loaded
        ' here.
        FilterConveyorStatusIDFilterComboBox = New ComboBox With {.Name = "FilterConveyorStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterConveyorStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        FilterConveyorStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
        FilterConveyorStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' Free-text filter; its label says it matches serial number or unique identifier, the same
        ' two values shown in the AssetSerialNo and UniqueIdentifier columns.
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        DBSearchTextFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No / UID:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Edit

        ' GridColumn takes 25 positional arguments. As used here they begin with name, column
        ' type, caption, a size, pin side and permission, and later include the security group
        ' (14th), alignment (19th) and two format strings (23rd and 24th). The housekeeping
        ' columns pass Nothing for most of them.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from the other housekeeping columns only by a size of 21 and being pinned to the
        ' left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TEXT, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TEXT, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The data columns take their names from ConveyorAsset_List.Fields constants. This same
        ' constant is also passed to the Grid constructor below, so the two must stay in step.
        Grid_Columns.ConveyorAssetID = New GridColumn(ConveyorAsset_List.Fields.CONVEYORASSETID, ColumnType.INTEGER, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterConveyorStatusID = New GridColumn(ConveyorAsset_List.Fields.FILTERCONVEYORSTATUSID, ColumnType.INTEGER, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Must be assigned before EditConveyorAssetButton is built. That column reads this Shared
        ' property as its last argument and would receive Nothing if this line came later.
        Grid_Columns.IsNotSuccess = New GridColumn(ConveyorAsset_List.Fields.ISNOTSUCCESS, ColumnType.BOOLEAN, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(ConveyorAsset_List.Fields.TRAFFICLIGHTID, ColumnType.INTEGER, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as TEXT, yet it is given two "dd MMM yyyy HH:mm" format strings and a size of
        ' 140. Its caption's vbCrLf splits the header over two lines, as do the other two-word
        ' captions.
        Grid_Columns.AddedDateTime = New GridColumn(ConveyorAsset_List.Fields.ADDEDDATETIME, ColumnType.TEXT, "API Call" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.UniqueIdentifier = New GridColumn(ConveyorAsset_List.Fields.UNIQUEIDENTIFIER, ColumnType.TEXT, "Unique" & vbCrLf & "Identifier", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ModeName, ShortErrorMessage, ShortWarningMessage and ConveyorStatusName are the only
        ' columns with a value in the 11th argument (25, 103, 103 and 50).
        Grid_Columns.ModeName = New GridColumn(ConveyorAsset_List.Fields.MODENAME, ColumnType.TEXT, "Conveyor" & vbCrLf & "Mode", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetSerialNo = New GridColumn(ConveyorAsset_List.Fields.ASSETSERIALNO, ColumnType.TEXT, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortErrorMessage = New GridColumn(ConveyorAsset_List.Fields.SHORTERRORMESSAGE, ColumnType.TEXT, "Error" & vbCrLf & "Message", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortWarningMessage = New GridColumn(ConveyorAsset_List.Fields.SHORTWARNINGMESSAGE, ColumnType.TEXT, "Warning" & vbCrLf & "Message", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Declared ahead of the other right-pinned columns (LaneNo, ConveyorStatusName and the
        ' edit button) with a size of 5.
        Grid_Columns.PreSeparator134240 = New GridColumn("PreSeparator134240", ColumnType.SEPARATOR, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Integer column, right aligned. Under .NET numeric formatting, "################0" prints
        ' 42 as "42" and 0 as "0", because the final 0 forces at least one digit. "d0" likewise
        ' prints 42 as "42".
        Grid_Columns.LaneNo = New GridColumn(ConveyorAsset_List.Fields.LANENO, ColumnType.INTEGER, "Conveyor" & vbCrLf & "Lane", 60, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        Grid_Columns.ConveyorStatusName = New GridColumn(ConveyorAsset_List.Fields.CONVEYORSTATUSNAME, ColumnType.TEXT, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only column with Edit permission and with its first Boolean argument set to True.
        ' Its caption ">>" is the button text, and its size of 29 matches the button heights used
        ' above.
        Grid_Columns.EditConveyorAssetButton = New GridColumn("GRID_EDITCONVEYORASSETBUTTON", ColumnType.BUTTON, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True, False, False, False, Nothing, Nothing, Nothing, "API Calls", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsNotSuccess)

        ' Built from the Grid_Columns type rather than from a list of columns, so every Shared
        ' column property above is set before this line. It is keyed on the ConveyorAssetID field
        ' constant and uses the same "API Calls" group.
        Grid = New Grid("Grid", GetType(Grid_Columns), ConveyorAsset_List.Fields.CONVEYORASSETID, PermissionType.Edit, False, False, True, False, False, False, "API Calls", False, Nothing, Nothing, Nothing, False, False)

        ' The second argument "Grid" matches GridTab's Name, so renaming the tab means changing
        ' both strings.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Must follow the TabStrip's creation, since it is called on that instance. This is the
        ' only use of the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace

' Builds the control set for a list screen of recovered SIM IMEI numbers: header labels, a
' collapsible filter panel, four filter inputs, a single grid tab and an export button. The
' constructor creates every control, then fills the shared column definitions in Grid_Columns,
' then builds the Grid from that type, then wraps the tab in a TabStrip. That order matters
' because the Grid is handed only the Grid_Columns type, so the columns it can reach are the
' shared properties set just before it. The class only constructs and exposes these objects
' through the IFields properties; it attaches no event handlers and runs no queries.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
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

Namespace SIMIMEI_Recovery.List

    ''' <summary>
    ''' Each public property is filled once in the constructor and exposed through IFields, so
    ''' replacing one after construction leaves any copy already taken by a caller unchanged.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Steps run strictly in sequence: labels and buttons first, then filter controls, then
        ''' columns, then Grid, then Tabs, which needs GridTab to already exist.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Recovered SIM IMEI"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user caption is concatenated once here from WFSV.CurrentUser, so it shows the
            ' user as of construction and nothing in this class refreshes it. With AutoSize off,
            ' the text is placed at the top right of whatever size the layout gives the label.
            Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                          .AutoSize = False,
                                                          .Font = StyleHelper.GetFont(8.25F, False, False),
                                                          .ForeColor = Color.White,
                                                          .TextAlignment = ContentAlignment.TopRight}
            Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' The same "Filters" caption is used twice, once horizontal for the expanded panel and
            ' once vertical for the collapsed one, so a caption change must be made on both
            ' labels.
            Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters",
                 .Font = StyleHelper.GetFont(14, False, False),
                 .ForeColor = Color.White,
                 .TextOrientation = Orientation.Vertical}
            Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption; nothing in this class writes to it later.
            Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            ' The three filter-panel labels are marked NoChange for design permissions, while the
            ' header labels and the four filter-panel buttons are left at their defaults.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            ' The Name "Grid" is the same string passed to the TabStrip below; renaming one
            ' without the other breaks that match.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Recovered SIM IMEI Numbers"}
            ' _GridTab is the backing field of the GridTab auto-property, so this sets the
            ' security group on the same Tab created on the line above.
            _GridTab.ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"
            ' IsDataAction is set to False only on this button, and it shares the "Client SIM IMEI
            ' Numbers" security group with the tab, the grid and the visible columns.
            Me.ExportToExcelButton = New Button With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
            Me.ExportToExcelButton.ControlPermissions.SecurityGroup = "Client SIM IMEI Numbers"
            ' This is the only filter marked IsRequired, and its label caption ends in " *" to
            ' match; the date and search filters are optional.
            Me.ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            Me.ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
            Me.ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            ' Both bounds are 1 January, so CDate reads "01/01/1900" and "01/01/2050" the same
            ' whichever day/month order the current culture uses. The filter shows dates as
            ' dd/MM/yyyy, while the grid column below uses dd MMM yyyy.
            Me.RecoveryFromDateFilterDatePicker = New DatePicker With {.Name = "RecoveryFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.RecoveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.RecoveryFromDateFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Recovery From Date:"}
            Me.RecoveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            ' Mirrors the From picker with the same range and format; nothing here checks that the
            ' From date is not later than the To date.
            Me.RecoveryToDateFilterDatePicker = New DatePicker With {.Name = "RecoveryToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.RecoveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.RecoveryToDateFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Recovery To Date:"}
            Me.RecoveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            ' Each filter control and its label get NoChange design permissions, paired line by
            ' line.
            Me.DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            Me.DBSearchTextFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoChange
            ' The six COLUMN_ definitions share one pattern: String type, no caption, ReadWrite
            ' permission and no security group, which sets them apart from the captioned data
            ' columns further down.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other COLUMN_ entries only in its fourth argument, 21, and in being
            ' pinned to the left edge through Telerik's PinnedColumnPosition, so it stays in view
            ' when the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two ID columns use the Integer column type and have no caption, unlike the named
            ' data columns after them. Their field names come from SIMIMEI_RecoveryList.Fields
            ' constants rather than literals.
            Grid_Columns.ConsignmentClientID = New GridColumn(SIMIMEI_RecoveryList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineID = New GridColumn(SIMIMEI_RecoveryList.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The captioned data columns are all ReadOnly and carry the "Client SIM IMEI Numbers"
            ' security group. The eleventh argument varies among them: 50 here, 25 for serial and
            ' IMEI, Nothing for the date.
            Grid_Columns.ConsignmentClientName = New GridColumn(SIMIMEI_RecoveryList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.String, "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetSerialNo = New GridColumn(SIMIMEI_RecoveryList.Fields.ASSETSERIALNO, ColumnType.String, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other data columns, this one sets the fourth argument to 90, centres its
            ' content and supplies "dd MMM yyyy" twice near the end of the list, so a 5 March 2024
            ' value would read "05 Mar 2024".
            Grid_Columns.RecoveryDate = New GridColumn(SIMIMEI_RecoveryList.Fields.RECOVERYDATE, ColumnType.String, "Recovery Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.SIMIMEINo = New GridColumn(SIMIMEI_RecoveryList.Fields.SIMIMEINO, ColumnType.String, "SIM IMEI No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Client SIM IMEI Numbers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Receives the Grid_Columns type together with the SALESORDERLINEID field name, so the
            ' shared column properties must be assigned before this line. Because they are Shared,
            ' building a second Fields instance reassigns the columns that any earlier grid was
            ' built from.
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), SIMIMEI_RecoveryList.Fields.SALESORDERLINEID, PermissionType.NoChange, False, False, False, False, False, False, "Client SIM IMEI Numbers", False, Nothing, Nothing, Nothing, False, False)
            ' The selected tab is named by the string "Grid", matching the Name given to GridTab.
            ' The list holds only that one tab.
            Me.Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' This is the only place that uses the stored configuration after construction begins.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Set only in the constructor and read only by the UseCustomKeyHandlers call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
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
        ''' This initializer runs before the constructor body, so the value is already present while
        ''' the controls are being built. Nothing in the constructor changes it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 6081
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property ExportToExcelButton As Button
        Public Property ConsignmentClientIDFilterComboBox As ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label
        Public Property RecoveryFromDateFilterDatePicker As DatePicker
        Public Property RecoveryFromDateFilterDatePicker_Label As Label
        Public Property RecoveryToDateFilterDatePicker As DatePicker
        Public Property RecoveryToDateFilterDatePicker_Label As Label
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        Public Property Grid As Grid

        ''' <summary>
        ''' Holds only Shared properties, so the structure acts as a process-wide column registry
        ''' rather than per-instance data. Its property names are also what the Grid sees through
        ''' GetType(Grid_Columns).
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property RecoveryDate As GridColumn
            Public Shared Property SIMIMEINo As GridColumn
        End Structure
    End Class

End Namespace

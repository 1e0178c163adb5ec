' Builds every control of a list screen for check-in API call records in a single constructor:
' header labels, the buttons and labels of a collapsible filter panel, filter inputs paired with
' caption labels, an export button, and a grid hosted on a single tab. The grid's column
' definitions are held as Shared properties of the nested Grid_Columns structure, and the grid
' receives that structure by type rather than as a list of column objects. The order of the
' constructor matters: all columns are assigned before the grid is created, the IsNotSuccess
' column before the edit button column that takes it as an argument, the tab before the strip that
' holds it, and the custom key handlers are attached last. Everything the screen needs is exposed
' through public properties, and the class implements IFields.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Enums
Imports RalnoRo.WinForms.Security

Namespace AssetCheckIn.List
    ''' <summary>
    ''' The class only holds controls, and every member is created in the constructor. The columns
    ''' are Shared members of Grid_Columns, so they belong to the type and not to an instance, and
    ''' each new Fields replaces the column objects that earlier instances see through that type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor. It is ReadOnly, so it is set once in
        ''' the first constructor statement, and the only place this class reads it is the
        ''' UseCustomKeyHandlers call at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title gets a fixed caption in the constructor. The subtitle label is styled but
        ''' given no caption here, so its text stays at the label's default until other code sets
        ''' it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        ''' <summary>
        ''' The filter panel has separate labels and buttons for its expanded and collapsed states
        ''' ("&lt;&lt;" and "&gt;&gt;"). Both pairs exist at once, so the code that shows one state
        ''' must hide the other.
        ''' </summary>
        Public Property FilterPanelClearButton As Buttons.Button
        Public Property FilterPanelFilterButton As Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Labels.Label
        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button
        ''' <summary>
        ''' Created with an empty caption. It only shows text after other code writes a validation
        ''' message into it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label
        ''' <summary>
        ''' The auto-property initialiser runs before the constructor body, so the value is already
        ''' in place when New starts. Because the type is nullable, a caller can also clear it to
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5483
        ''' <summary>
        ''' A strip with a single tab, built at the very end of the constructor from GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        ''' <summary>
        ''' A non-data action (IsDataAction = False) guarded by the same "API Calls" security group
        ''' as the grid tab.
        ''' </summary>
        Public Property ExportReportButton As Buttons.Button
        ''' <summary>
        ''' The two required date filters. Their labels end in "*", which matches IsRequired = True
        ''' on both pickers.
        ''' </summary>
        Public Property DateFromFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property DateFromFilterDatePicker_Label As Labels.Label
        Public Property DateToFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property DateToFilterDatePicker_Label As Labels.Label
        ''' <summary>
        ''' The consignment order filter uses a text box, a "&gt;&gt;" button and a label.
        ''' SalesOrderID is a separate nullable value that the constructor never assigns, so it is
        ''' Nothing until something sets it.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector As Controls.TextBoxes.NonMaskedTextBox
        Public Property SalesOrderID As Integer?
        Public Property SalesOrderIDFilterSelector_Button As Buttons.Button
        Public Property SalesOrderIDFilterSelector_Label As Labels.Label
        ''' <summary>
        ''' Status, asset type, model, badge and label filters are combo boxes. No items are added
        ''' to them in this class.
        ''' </summary>
        Public Property FilterConveyorStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property FilterConveyorStatusIDFilterComboBox_Label As Labels.Label
        Public Property DBSearchTextFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Labels.Label
        Public Property AssetTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Labels.Label
        Public Property AssetModelIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Labels.Label
        Public Property BadgeClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property BadgeClientIDFilterComboBox_Label As Labels.Label
        Public Property LabelClientIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property LabelClientIDFilterComboBox_Label As Labels.Label
        ''' <summary>
        ''' Created after every Grid_Columns property has been assigned, because the grid is given
        ''' the structure's type rather than the column objects.
        ''' </summary>
        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' Each property is Shared, so the columns exist once per application domain rather than
        ''' once per screen instance. The constructor fills all of them before it builds the grid.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six COLUMN_ entries use literal names and PermissionType.Hidden. Unlike the data
            ''' columns, they are not built from the AssetCheckIn_List field constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            ''' <summary>
            ''' These are the ID columns and the IsNotSuccess flag. They are hidden, and their names
            ''' come from the data-layer field constants so that they line up with the list's data
            ''' fields.
            ''' </summary>
            Public Shared Property AssetCheckInID As Controls.Grids.GridColumn
            Public Shared Property AssetModelID As Controls.Grids.GridColumn
            Public Shared Property AssetTypeID As Controls.Grids.GridColumn
            Public Shared Property BadgeClientID As Controls.Grids.GridColumn
            Public Shared Property FilterConveyorStatusID As Controls.Grids.GridColumn
            Public Shared Property IsNotSuccess As Controls.Grids.GridColumn
            Public Shared Property LabelClientID As Controls.Grids.GridColumn
            Public Shared Property SalesOrderID As Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As Controls.Grids.GridColumn
            ''' <summary>
            ''' The visible data columns, in the order they are assigned. The two separator entries
            ''' split them into a free-scrolling middle group and a right-pinned group.
            ''' </summary>
            Public Shared Property DeliveryPalletStockLocationName As Controls.Grids.GridColumn
            Public Shared Property AddedDateTime As Controls.Grids.GridColumn
            Public Shared Property UniqueIdentifier As Controls.Grids.GridColumn
            ''' <summary>
            ''' A separator column whose name matches its property name. The numeric suffix is part
            ''' of the name and is used here as it stands.
            ''' </summary>
            Public Shared Property PostSeparator122114 As Controls.Grids.GridColumn
            Public Shared Property AssetSerialNo As Controls.Grids.GridColumn
            Public Shared Property AssetTypeName As Controls.Grids.GridColumn
            Public Shared Property AssetModel As Controls.Grids.GridColumn
            Public Shared Property Manufacturer As Controls.Grids.GridColumn
            Public Shared Property ModuleSerialNo As Controls.Grids.GridColumn
            Public Shared Property Badge As Controls.Grids.GridColumn
            Public Shared Property Label As Controls.Grids.GridColumn
            Public Shared Property ManufacturerSerialNo As Controls.Grids.GridColumn
            Public Shared Property ManufactureYear As Controls.Grids.GridColumn
            Public Shared Property HasAttachedAsset As Controls.Grids.GridColumn
            Public Shared Property ShortErrorMessage As Controls.Grids.GridColumn
            Public Shared Property ShortWarningMessage As Controls.Grids.GridColumn
            ''' <summary>
            ''' This separator is the first of four columns pinned to the right, along with LaneNo,
            ''' ConveyorStatusName and EditAssetCheckInButton.
            ''' </summary>
            Public Shared Property PreSeparator122131 As Controls.Grids.GridColumn
            Public Shared Property LaneNo As Controls.Grids.GridColumn
            Public Shared Property ConveyorStatusName As Controls.Grids.GridColumn
            ''' <summary>
            ''' This is the only column of ColumnType.Button. It is named
            ''' "GRID_EDITASSETCHECKINBUTTON", which differs from its property name.
            ''' </summary>
            Public Shared Property EditAssetCheckInButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' WFSV.CurrentUser must be set before this runs, because its DisplayName and UserRole are
        ''' read while the header labels are built. If CurrentUser were Nothing, accessing them
        ''' would throw a NullReferenceException.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            ' The title caption is the same text as the GridTab caption further down. If one
            ' changes, the other needs the same change to stay consistent.
            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Check In API Calls"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once as DisplayName, then " - ", then UserRole. For example,
            ' "A" and "B" give "A - B". Later changes to the current user do not update it.
            ' AutoSize is off, so TopRight alignment takes effect inside whatever bounds the
            ' layout gives the label.
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            Me.FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' This label matches the expanded one except for its vertical text orientation, which
            ' suits the narrow collapsed panel.
            Me.FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' All four filter-panel buttons use height 29, and so do the export button and the
            ' numeric argument of the grid's button column, which keeps the button sizes uniform.
            Me.FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' The "&" before a letter follows the WinForms access-key convention, so "&Filter",
            ' "C&lear" and "E&xport to Excel" mark F, l and x as access keys, provided Caption
            ' reaches the underlying control text.
            Me.FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Color.FromArgb with three arguments builds an opaque colour from red, green and blue
            ' values, with alpha fixed at 255.
            Me.Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' These three labels are set to PermissionType.Ignore for design permissions. The
            ' header labels and panel buttons keep the library's default, since they get no
            ' setting here.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Ignore

            ' The Name "Grid" must match the second argument passed to the TabStrip at the end of
            ' the constructor.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Check In API Calls"}
            ' "API Calls" is used as the security group on the tab, the export button, the grid
            ' and every visible data column. Renaming the group means editing every one of those
            ' literals together.
            Me.GridTab.ControlPermissions.SecurityGroup = "API Calls"
            Me.ExportReportButton = New Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            Me.ExportReportButton.ControlPermissions.SecurityGroup = "API Calls"


            ' CDate parses using the current culture, but both bounds have the same day and month
            ' digits, so reading them day-first or month-first gives the same value. The display
            ' format is day-first regardless of culture.
            Me.DateFromFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            ' Like every filter label here, it is marked IsFilterLabel and paired by name with the
            ' control above it, using the control's name plus "_Label".
            Me.DateFromFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date From: *"}
            Me.DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore

            ' Configured the same way as the Date From picker, with the same bounds and format.
            ' Nothing in this class checks that the From date comes before the To date.
            Me.DateToFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            Me.DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.DateToFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date To: *"}
            Me.DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore

            ' Unlike the other filters, this text box and its label use PermissionType.Read
            ' instead of Ignore.
            Me.SalesOrderIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
            Me.SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Read
            Me.SalesOrderIDFilterSelector_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
            Me.SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' This button gets neither a Name nor a permission setting, so both stay at the
            ' library's defaults.
            Me.SalesOrderIDFilterSelector_Button = New Controls.Buttons.Button() With {.Caption = ">>"}

            ' Each combo box filter follows the same pattern: a Name equal to the property name,
            ' IsFilter = True, height 23, and PermissionType.Ignore for both the box and its
            ' label.
            Me.FilterConveyorStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FilterConveyorStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.FilterConveyorStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.FilterConveyorStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
            Me.FilterConveyorStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            ' The search box sits in the same filter block as the combo boxes and has the same
            ' settings. Its label caption says what it matches: a serial number or a UID.
            Me.DBSearchTextFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.DBSearchTextFilterTextBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No / UID:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.AssetTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            Me.AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.AssetModelIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.AssetModelIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            Me.AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.BadgeClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "BadgeClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.BadgeClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.BadgeClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Badge:"}
            Me.BadgeClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.LabelClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "LabelClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.LabelClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Ignore
            Me.LabelClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Label:"}
            Me.LabelClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Ignore

            ' All COLUMN_ entries share the same argument pattern: literal name, Text type, Hidden
            ' permission, no security group and no caption. Only the error button entry differs,
            ' in its numeric argument and its pinning.
            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Besides the separators and the right-pinned group, this is the only entry with a pin
            ' position, and the only one pinned Left, which keeps it in place while the other
            ' columns scroll.
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The key column. The same AssetCheckIn_List.Fields.ASSETCHECKINID constant is passed
            ' to the Grid constructor as well, so the two must stay in step.
            Grid_Columns.AssetCheckInID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETCHECKINID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModelID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETMODELID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETTYPEID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.BADGECLIENTID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterConveyorStatusID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.FILTERCONVEYORSTATUSID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A hidden CheckBox column. Even though it is never shown, the edit button column at
            ' the end takes this column object as its last argument, so it has to be assigned
            ' first.
            Grid_Columns.IsNotSuccess = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ISNOTSUCCESS, Controls.Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.LABELCLIENTID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.SALESORDERID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A vbCrLf inside a caption splits the header text into two lines. This column also
            ' passes 75 as its eleventh argument, where most columns pass Nothing.
            Grid_Columns.DeliveryPalletStockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, Controls.Grids.ColumnType.Text, "Delivery" & vbCrLf & "Pallet", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column is of Text type but gets date format strings. "dd MMM yyyy HH:mm" shows
            ' the day, an abbreviated month name, the year and a 24-hour time, and both format
            ' arguments use the same pattern.
            Grid_Columns.AddedDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ADDEDDATETIME, Controls.Grids.ColumnType.Text, "API Call" & vbCrLf & "Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.UniqueIdentifier = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.UNIQUEIDENTIFIER, Controls.Grids.ColumnType.Text, "Unique" & vbCrLf & "Identifier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Separator-type column with numeric argument 5, not pinned. It marks the end of the
            ' leading data columns and the start of the asset details.
            Grid_Columns.PostSeparator122114 = New Controls.Grids.GridColumn("PostSeparator122114", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetSerialNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETSERIALNO, Controls.Grids.ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Several visible columns pass a number in the eleventh position: 75, 25, 103, 103 and
            ' 50. These values are specific to each column and are not shared.
            Grid_Columns.AssetTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETTYPENAME, Controls.Grids.ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetModel = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETMODEL, Controls.Grids.ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Manufacturer = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.MANUFACTURER, Controls.Grids.ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ModuleSerialNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.MODULESERIALNO, Controls.Grids.ColumnType.Text, "Module" & vbCrLf & "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Badge = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.BADGE, Controls.Grids.ColumnType.Text, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Label = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.LABEL, Controls.Grids.ColumnType.Text, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerSerialNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.MANUFACTURERSERIALNO, Controls.Grids.ColumnType.Text, "Manufacturer" & vbCrLf & "Serial / GUID", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom pattern "################0" always shows at least one digit and no
            ' decimals or grouping, and "d0" is the standard integer format with no minimum
            ' padding. For example, the value 7 is shown as "7".
            Grid_Columns.ManufactureYear = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.MANUFACTUREYEAR, Controls.Grids.ColumnType.Number, "Year of" & vbCrLf & "Manufacture", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' CheckBox columns are the only boolean display in the grid. This one is visible,
            ' while IsNotSuccess is hidden.
            Grid_Columns.HasAttachedAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.HASATTACHEDASSET, Controls.Grids.ColumnType.CheckBox, "Attached" & vbCrLf & "Asset?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortErrorMessage = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.SHORTERRORMESSAGE, Controls.Grids.ColumnType.Text, "Error" & vbCrLf & "Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ShortWarningMessage = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.SHORTWARNINGMESSAGE, Controls.Grids.ColumnType.Text, "Warning" & vbCrLf & "Message", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned Right. Together with the three columns after it, it forms the right-pinned
            ' block, separated from the scrolling columns.
            Grid_Columns.PreSeparator122131 = New Controls.Grids.GridColumn("PreSeparator122131", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the same number formats as ManufactureYear. For example, lane 3 is shown as
            ' "3", right-aligned.
            Grid_Columns.LaneNo = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.LANENO, Controls.Grids.ColumnType.Number, "Conveyor" & vbCrLf & "Lane", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            Grid_Columns.ConveyorStatusName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.CONVEYORSTATUSNAME, Controls.Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with True in the first boolean position and the only one with a
            ' non-Nothing last argument. That argument is the IsNotSuccess column object, so if
            ' this line moved above that column's assignment, Nothing would be passed instead.
            Grid_Columns.EditAssetCheckInButton = New Controls.Grids.GridColumn("GRID_EDITASSETCHECKINBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, True, False, False, False, Nothing, Nothing, Nothing, "API Calls", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.IsNotSuccess)

            ' Takes GetType(Grid_Columns) rather than column instances, so whatever the grid reads
            ' from that type comes from the Shared properties assigned just above. The third
            ' argument is the same ASSETCHECKINID constant used for the hidden key column.
            Me.Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.AssetCheckIn_List.Fields.ASSETCHECKINID, PermissionType.Ignore, False, False, True, False, False, False, "API Calls", False, Nothing, Nothing, Nothing, False, False)

            ' The strip holds GridTab as its only tab. The "Grid" argument matches GridTab.Name,
            ' so renaming the tab requires changing this literal as well.
            Me.Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

            ' ///////////////////////////////////////////////
            ' The following line is required, do not remove.
            ' ///////////////////////////////////////////////
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

    End Class

End Namespace

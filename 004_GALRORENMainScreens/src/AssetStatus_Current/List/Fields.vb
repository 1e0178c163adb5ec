' Builds every control for a read-only summary screen: header labels, filter panel buttons and
' labels, seven filter combo boxes, four date pickers, one check box, a grid and the tab strip
' that holds it. Everything is created in the constructor and exposed through IFields properties
' for the screen code to lay out and wire up. Grid column definitions go into the shared
' properties of Grid_Columns, so they are common to every instance. The order inside the
' constructor matters: HasTotalCount must exist before ViewAssetButton refers to it, all columns
' must exist before the Grid receives the Grid_Columns type, and the tab strip must exist before
' it gets its key handlers.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Namespace AssetStatus_Current.List
    ''' <summary>
    ''' Holds no logic beyond construction. Each property is filled once in New, and the IFields
    ''' contract is how the rest of the screen reaches these controls.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Kept from the constructor argument. In this class it is read only when the tab strip's
        ''' custom key handlers are installed at the end of New.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Builds controls in dependency order. Header and filter panel chrome comes first, then
        ''' filter inputs with their labels, then grid columns, then the grid, and last the tab
        ''' strip that depends on GridTab.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' A fixed screen number, stored in a nullable property, so callers can tell a set
            ' value from Nothing.
            AppScreenID = 4154
            _cfg = configuration
            ' The title uses a larger font than the subtitle (14 against 12) and no caption
            ' override beyond the fixed heading text. The subtitle gets no caption here, so it
            ' starts blank until other code sets one.
            HeaderPanelTitleLabel = New Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14, False),
                .ForeColor = Color.White,
                .Caption = "Work In Progress"}
            HeaderPanelSubTitleLabel = New Label With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow}
            ' The caption is built once, while the constructor runs, from the current user's
            ' display name and role. A later change to CurrentUser does not update it. If either
            ' value is Nothing, VB's & operator treats it as an empty string, giving for example "
            ' - Admin". AutoSize is off so the top-right alignment applies within a fixed width.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.25, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight}
            ' The expanded and collapsed filter labels carry the same caption. The collapsed one
            ' is drawn vertically so it fits the narrow strip shown when the panel is folded.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont,
                .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = WinForms.Helpers.StyleHelper.GetFont,
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical}
            ' Collapse and expand buttons share the 29 height used by every button in this class,
            ' so the filter panel buttons line up.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29}
            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29}
            ' The ampersand marks the access-key letter in the usual WinForms way, so "&Filter"
            ' and "C&lear" use different letters and do not clash.
            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29}
            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29}
            ' Starts with an empty caption and is filled by validation code elsewhere. FromArgb
            ' with three arguments gives an opaque colour (red 255, green 247, blue 91).
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.0F, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)}
            ' Only the filter-related labels get a design permission. Header labels and the four
            ' filter panel buttons are left at their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create

            ' The tab and the export button below are governed by the "Work In Progress" security
            ' group, not by a design permission type like the filter controls.
            GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Work In Progress"}
            GridTab.ControlPermissions.SecurityGroup = "Work In Progress"
            ' Not marked as a data action, unlike controls that change records. Its Name,
            ' "ExportReport", is set explicitly so it can be found by name.
            ExportReportButton = New Button With {
                .Caption = "E&xport to PDF",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = "Work In Progress"
            ' Each filter follows the same pattern: an input with IsFilter set, Height 23 and a
            ' Create design permission, then a label with IsFilterLabel set and white text, also
            ' with a Create design permission. Adding a filter means repeating all four steps and
            ' adding the matching pair of properties.
            AssetStatusIDFilterComboBox = New ComboBox With {
                .Name = "AssetStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            AssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' Filter labels are separate Label objects, not captions on the inputs, so each pair
            ' must be kept in step by hand when renaming.
            AssetStatusIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Asset Status:"}
            AssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            AssetTypeIDFilterComboBox = New ComboBox With {
                .Name = "AssetTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            AssetTypeIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            AssetModelIDFilterComboBox = New ComboBox With {
                .Name = "AssetModelIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            AssetModelIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ManufacturerIDFilterComboBox = New ComboBox With {
                .Name = "ManufacturerIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ManufacturerIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Manufacturer:"}
            ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ConsignmentClientIDFilterComboBox = New ComboBox With {
                .Name = "ConsignmentClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ConsignmentClientIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Consignment Client:"}
            ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            OwnerClientIDFilterComboBox = New ComboBox With {
                .Name = "OwnerClientIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            OwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            OwnerClientIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Owner:"}
            OwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ServiceTypeIDFilterComboBox = New ComboBox With {
                .Name = "ServiceTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23}
            ServiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ServiceTypeIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Service Type:"}
            ServiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' All four date pickers share the same display format and range bounds. Both bound
            ' strings use 01 for day and month, so CDate gives the same result whether the current
            ' culture reads day first or month first.
            ConsignmentArrivalFromDateFilterDatePicker = New DatePicker With {
                .Name = "ConsignmentArrivalFromDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23}
            ConsignmentArrivalFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ConsignmentArrivalFromDateFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Consignment Arrival From Date:"}
            ConsignmentArrivalFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' The "To" picker is independent of the "From" picker here. Nothing in this class
            ' checks that the from date is no later than the to date.
            ConsignmentArrivalToDateFilterDatePicker = New DatePicker With {
                .Name = "ConsignmentArrivalToDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23}
            ConsignmentArrivalToDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ConsignmentArrivalToDateFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Consignment Arrival To Date:"}
            ConsignmentArrivalToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ProcessingCompleteFromDateFilterDatePicker = New DatePicker With {
                .Name = "ProcessingCompleteFromDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23}
            ProcessingCompleteFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' Only in the Archive app instance, the two processing-complete pickers also get a
            ' Read app-instance permission. In other instances that property is left untouched,
            ' and the consignment-arrival pickers never get it.
            If APSV.AppInstance = Enums.DBAppInstance.Archive Then
                ProcessingCompleteFromDateFilterDatePicker.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
            End If
            ProcessingCompleteFromDateFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Processing Complete From Date:"}
            ProcessingCompleteFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ProcessingCompleteToDateFilterDatePicker = New DatePicker With {
                .Name = "ProcessingCompleteToDateFilterDatePicker",
                .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"),
                .MaxValue = CDate("01/01/2050"),
                .IsFilter = True,
                .Height = 23}
            ProcessingCompleteToDateFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' Same Archive-only rule as the "From" picker, so the pair always ends up with
            ' matching permissions.
            If APSV.AppInstance = Enums.DBAppInstance.Archive Then
                ProcessingCompleteToDateFilterDatePicker.ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.Read
            End If
            ProcessingCompleteToDateFilterDatePicker_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Processing Complete To Date:"}
            ProcessingCompleteToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' Uses the fully qualified CheckBox type because no Imports covers the CheckBoxes
            ' namespace. Apart from that it follows the same filter pattern as the combo boxes.
            IsNotPendingDeliveryFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsNotPendingDeliveryFilterCheckBox",
                .IsFilter = True,
                .Height = 23}
            IsNotPendingDeliveryFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create
            ' The label's wording ("On Site Only?") differs from the control name, so search by
            ' control name rather than caption when tracing this filter.
            IsNotPendingDeliveryFilterCheckBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "On Site Only?:"}
            IsNotPendingDeliveryFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Create

            'Grid
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ bookkeeping columns are text columns with no caption or width, an
            ' Update permission and identical flags. They differ only in the name string they are
            ' given.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column given a numeric value in the fourth position (21), and
            ' the only one pinned left, so it stays in view while the grid scrolls sideways.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Update,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ID columns take their names from the AssetStatus_CurrentList field constants, so
            ' they follow the data layer's column names. Like the bookkeeping columns, they have
            ' no caption and an Update permission.
            Grid_Columns.AssetModelID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETSTATUSID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                      False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasTotalCount and IsNotPendingDelivery are CheckBox columns rather than Number
            ' columns. HasTotalCount must be assigned before ViewAssetButton, which receives it as
            ' an argument.
            Grid_Columns.HasTotalCount = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.HASTOTALCOUNT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotPendingDelivery = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ISNOTPENDINGDELIVERY, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                               False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.MANUFACTURERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OwnerClientID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.OWNERCLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceTypeID = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.SERVICETYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Update,
                                                        False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two name columns are the first with captions and a Read permission, and they
            ' carry the "Work In Progress" group string. They differ in the eleventh argument: 50
            ' here, 25 for AssetTypeName.
            Grid_Columns.AssetStatusName = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read,
                                                          False, False, False, False, 50, Nothing, Nothing, "Work In Progress", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read,
                                                        False, False, False, False, 25, Nothing, Nothing, "Work In Progress", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The caption is split by vbCrLf into two lines, "No of" and "Assets". The column has
            ' Sum summary and right alignment. "n0" is the .NET numeric format with group
            ' separators and no decimals, so a total of 12345 shows as "12,345" in an en-US
            ' culture.
            Grid_Columns.TotalCount = New GridColumn(DAL.Silos.AssetStatus_CurrentList.Fields.TOTALCOUNT, ColumnType.Number, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read,
                                                     False, False, False, False, Nothing, Nothing, Nothing, "Work In Progress", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight,
                                                     Nothing, Nothing, Nothing, "n0", "n0", Nothing)

            ' Passes Grid_Columns.HasTotalCount as a column object, so that property must already
            ' be set. Moving this statement above the HasTotalCount assignment would pass Nothing
            ' instead. It is pinned right, uses Create permission, is the only column whose first
            ' boolean is True, and carries the "Asset Full List" group string rather than "Work In
            ' Progress".
            Grid_Columns.ViewAssetButton = New GridColumn("GRID_VIEWASSETBUTTON", ColumnType.Button, "Assets >>", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Create,
                                                          True, False, False, False, Nothing, Nothing, Nothing, "Asset Full List", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasTotalCount)

            ' Receives the Grid_Columns type, not instances, plus ASSETSTATUSID as the key field.
            ' Every Grid_Columns property is assigned above this point, so whatever the grid reads
            ' from that type is already populated.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid(
                "Grid",
                GetType(Grid_Columns),
                GALROREN.Common.DAL.Silos.AssetStatus_CurrentList.Fields.ASSETSTATUSID,
                RalnoRo.WinForms.Security.PermissionType.Create,
                False,
                False,
                False,
                False,
                False,
                False,
                "Work In Progress",
                False,
                Nothing,
                Nothing,
                Nothing,
                False,
                False)
            ' The strip holds just one tab. The second argument repeats GridTab's Name, "Grid", so
            ' renaming one without the other would leave them different.
            Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
            ' Called only after Tabs exists, because it is an instance call on the new strip. It
            ' uses the configuration kept in _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
        ''' <summary>
        ''' Auto-implemented properties with public setters. Values set in the constructor can be
        ''' replaced by any caller holding this object.
        ''' </summary>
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
        ''' Nullable so it can be left unset. This constructor always assigns it.
        ''' </summary>
        Public Property AppScreenID As Integer?
        ''' <summary>
        ''' Set at the end of the constructor, after GridTab is created, because the strip is built
        ''' from that tab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Layout.Tabs.Tab
        Public Property ExportReportButton As Button
        ''' <summary>
        ''' Each filter input property is followed by its _Label property, matching the pairs
        ''' created in the constructor.
        ''' </summary>
        Public Property AssetStatusIDFilterComboBox As ComboBox
        Public Property AssetStatusIDFilterComboBox_Label As Label
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label
        Public Property ManufacturerIDFilterComboBox As ComboBox
        Public Property ManufacturerIDFilterComboBox_Label As Label
        Public Property ConsignmentClientIDFilterComboBox As ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label
        Public Property OwnerClientIDFilterComboBox As ComboBox
        Public Property OwnerClientIDFilterComboBox_Label As Label
        Public Property ServiceTypeIDFilterComboBox As ComboBox
        Public Property ServiceTypeIDFilterComboBox_Label As Label
        Public Property ConsignmentArrivalFromDateFilterDatePicker As DatePicker
        Public Property ConsignmentArrivalFromDateFilterDatePicker_Label As Label
        Public Property ConsignmentArrivalToDateFilterDatePicker As DatePicker
        Public Property ConsignmentArrivalToDateFilterDatePicker_Label As Label
        Public Property ProcessingCompleteFromDateFilterDatePicker As DatePicker
        Public Property ProcessingCompleteFromDateFilterDatePicker_Label As Label
        Public Property ProcessingCompleteToDateFilterDatePicker As DatePicker
        Public Property ProcessingCompleteToDateFilterDatePicker_Label As Label
        ''' <summary>
        ''' Declared with the full namespace for the same reason as in the constructor.
        ''' </summary>
        Public Property IsNotPendingDeliveryFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsNotPendingDeliveryFilterCheckBox_Label As Label
        ''' <summary>
        ''' Built after all Grid_Columns entries. Reading it before the constructor finishes would
        ''' give Nothing.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' All members are Shared, so the structure acts as a single shared column catalogue rather
        ''' than per-instance data. Creating a second Fields replaces every column object for all
        ''' instances, and the grid of the first instance keeps whatever it already took from them.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetStatusID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            ''' <summary>
            ''' Used both as a grid column and as the reference handed to ViewAssetButton, so
            ''' removing it would also change that button column's definition.
            ''' </summary>
            Public Shared Property HasTotalCount As GridColumn
            Public Shared Property IsNotPendingDelivery As GridColumn
            Public Shared Property ManufacturerID As GridColumn
            Public Shared Property OwnerClientID As GridColumn
            Public Shared Property ServiceTypeID As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property TotalCount As GridColumn
            ''' <summary>
            ''' Last in declaration order and the only Button-type column. It is assigned after
            ''' HasTotalCount in the constructor because it depends on it.
            ''' </summary>
            Public Shared Property ViewAssetButton As GridColumn
        End Structure
    End Class
End Namespace

' Builds every control of a list screen for consignment loads in one constructor and exposes each
' as a public property for the screen's other code to lay out and bind. The controls are the
' header labels, the filter panel buttons, the filter inputs with their captions, a single-tab
' strip and a grid. Grid columns are not instance members. The constructor writes them into the
' shared properties of the nested Grid_Columns structure, and only then creates the Grid, handing
' it that structure's type and the load ID field name. The tab, the action buttons, the visible
' columns and the grid all use the same security group string, "Consignment Loads", so renaming it
' means changing every occurrence together.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Silos.SalesOrderLoad_List


Namespace SalesOrderLoad.List
''' <summary>
''' Each instance creates its own controls, but the grid column definitions live in shared storage.
''' Constructing a second instance therefore replaces the columns that the first one assigned.
''' </summary>
Public Class Fields
Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor argument. In this class it is read only once, when the tab strip
    ''' installs its custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    'Header Panel

    Public Property HeaderPanelTitleLabel As Label
    ''' <summary>
    ''' Created without a caption, unlike the title label, so it shows no text until a caption is
    ''' assigned to it.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    'Filter Panel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable, with a fixed default assigned when the instance is created. Because it is a
    ''' settable property, code holding the instance can replace the value or clear it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5607

    Public Property Tabs As TabStrip

    ''' <summary>
    ''' The only tab placed in Tabs. Its Name, "Grid", is the same string the TabStrip receives as
    ''' its second argument.
    ''' </summary>
    Public Property GridTab As Tab
    Public Property AddSalesOrderLoadButton As Button
    Public Property ExportReportButton As Button
    ''' <summary>
    ''' Typed as Integer. The ±2,000,000,000 bounds set in the constructor fit inside Int32, whose
    ''' limits are about ±2.147 billion.
    ''' </summary>
    Public Property LoadNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property LoadNoFilterTextBox_Label As Label
    Public Property FilterSalesOrderLoadStatusIDFilterComboBox As ComboBox
    Public Property FilterSalesOrderLoadStatusIDFilterComboBox_Label As Label
    Public Property LoadTypeIDFilterComboBox As ComboBox
    Public Property LoadTypeIDFilterComboBox_Label As Label
    Public Property HaulierTypeIDFilterComboBox As ComboBox
    Public Property HaulierTypeIDFilterComboBox_Label As Label
    Public Property HaulierIDFilterComboBox As ComboBox
    Public Property HaulierIDFilterComboBox_Label As Label
    Public Property FilterConsignmentClientIDFilterComboBox As ComboBox
    Public Property FilterConsignmentClientIDFilterComboBox_Label As Label

    Public Property FilterSalesOrderIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' A separate nullable Integer kept next to the selector's text box. Nothing in this class sets
    ''' it, so it stays Nothing until other code assigns a value.
    ''' </summary>
    Public Property FilterSalesOrderID As Integer?
    Public Property FilterSalesOrderIDFilterSelector_Button As Button
    Public Property FilterSalesOrderIDFilterSelector_Label As Label
    ''' <summary>
    ''' The From and To pickers are independent controls with identical format and identical limits,
    ''' 1900 to 2050.
    ''' </summary>
    Public Property ScheduledDeliveryDateFromFilterDatePicker As DatePicker
    Public Property ScheduledDeliveryDateFromFilterDatePicker_Label As Label
    Public Property ScheduledDeliveryDateToFilterDatePicker As DatePicker
    Public Property ScheduledDeliveryDateToFilterDatePicker_Label As Label

    ''' <summary>
    ''' Built last among the controls, after every Grid_Columns property has been assigned.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Order matters in three places. The column properties are filled before the Grid is built.
    ''' The tab is built before the TabStrip that lists it. The TabStrip is assigned before Me.Tabs
    ''' is used for its key handlers, which would otherwise be called on Nothing.
    ''' </summary>
    Sub New(configuration As Configuration)

        _cfg = configuration

        'Header Panel

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Consignment Loads"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once from the current user. For example, a display name "Ops" and a
        ' role "Admin" give "Ops - Admin". Since the string is computed only here, later changes
        ' to the current user are not reflected. AutoSize is off and the text is aligned
        ' top-right, so the label's width comes from wherever it is placed.
        HeaderPanelUserInfoLabel = New Label With {.Caption = (WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole), .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        'Filter Panel
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
        ' Both filter captions read "Filters". This one is drawn vertically, matching the "<<" and
        ' ">>" buttons created next, which come as a pair for the two panel states.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' An ampersand in a caption marks the next letter as a keyboard mnemonic under the usual
        ' WinForms convention. "&Filter" is reached with Alt+F and "C&lear" with Alt+L. A letter
        ' reused by another caption on the same form gives two controls the same access key.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption in a bold 8-point font, so it shows nothing until text is
        ' assigned. The colour is given as explicit RGB components at full opacity.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Labels and filter inputs are exempted from design permission with PermissionType.None,
        ' while the tab and action buttons get the security group instead. The only filter
        ' controls treated differently are the Consignment Order selector and its label, which use
        ' BrowseOnly.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

        ' Assigning _GridTab writes the implicit backing field of the auto-implemented GridTab
        ' property, which has the same effect as setting the property. The later underscore
        ' assignments follow the same pattern.
        _GridTab = New Tab With {.Name = "Grid", .Caption = "Consignment Loads"}
        _GridTab.ControlPermissions.SecurityGroup = "Consignment Loads"

        ' The Add and Export buttons share height, security group and naming style. They differ
        ' only in caption, name and IsDataAction, which is True for adding and False for
        ' exporting.
        _AddSalesOrderLoadButton = New Button With {.Caption = "&Add Consignment Load", .Name = "AddSalesOrderLoad", .Height = 29}
        _AddSalesOrderLoadButton.IsDataAction = True
        _AddSalesOrderLoadButton.ControlPermissions.SecurityGroup = "Consignment Loads"

        _ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29}
        _ExportReportButton.IsDataAction = False
        _ExportReportButton.ControlPermissions.SecurityGroup = "Consignment Loads"

        ' "d0" renders the integer with no decimals and no group separators, so 12345 shows as
        ' 12345 and -42 as -42. The placeholder text appears while the box is empty.
        _LoadNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "LoadNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
        _LoadNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _LoadNoFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Load No:"}
        _LoadNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _FilterSalesOrderLoadStatusIDFilterComboBox = New ComboBox With {.Name = "FilterSalesOrderLoadStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        _FilterSalesOrderLoadStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _FilterSalesOrderLoadStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Load Status:"}
        _FilterSalesOrderLoadStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _LoadTypeIDFilterComboBox = New ComboBox With {.Name = "LoadTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        _LoadTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _LoadTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Load Type:"}
        _LoadTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _HaulierTypeIDFilterComboBox = New ComboBox With {.Name = "HaulierTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        _HaulierTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _HaulierTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Haulier Type:"}
        _HaulierTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _HaulierIDFilterComboBox = New ComboBox With {.Name = "HaulierIDFilterComboBox", .IsFilter = True, .Height = 23}
        _HaulierIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _HaulierIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Haulier:"}
        _HaulierIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _FilterConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "FilterConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
        _FilterConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None

        _FilterConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
        _FilterConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' Unlike the other filters, this is a plain text box paired with a ">>" button, and its
        ' text box and label use BrowseOnly rather than None. The button itself gets no permission
        ' type or security group here.
        _FilterSalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "FilterSalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        _FilterSalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.BrowseOnly

        _FilterSalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
        _FilterSalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.BrowseOnly

        _FilterSalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' The bounds are given as strings in the same day-first order as the FormatString. Both
        ' 01/01/1900 and 01/01/2050 read the same whether day or month comes first.
        _ScheduledDeliveryDateFromFilterDatePicker = New DatePicker With {.Name = "ScheduledDeliveryDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        _ScheduledDeliveryDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None

        _ScheduledDeliveryDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Scheduled Delivery Date From:"}
        _ScheduledDeliveryDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        _ScheduledDeliveryDateToFilterDatePicker = New DatePicker With {.Name = "ScheduledDeliveryDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        _ScheduledDeliveryDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None

        _ScheduledDeliveryDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Scheduled Delivery Date To:"}
        _ScheduledDeliveryDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

        ' In every GridColumn call the first argument is the column name, the second its type and
        ' the third its header text. The fourth is a width, with Nothing where none is given.
        ' These first six columns carry literal names rather than data-layer field constants, and
        ' all are Hidden Text columns.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error-button column is the only hidden column given a width, 21, and the only column
        ' pinned to the left. Every other pinned column is on the right.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The columns from here through TrafficLightID take their names from the data-layer Fields
        ' constants, are typed Decimal and are Hidden. They are part of the grid's column set
        ' without a header or a width.
        Grid_Columns.FilterConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.FILTERCONSIGNMENTCLIENTID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterSalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.FILTERSALESORDERID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterSalesOrderLoadStatusID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.FILTERSALESORDERLOADSTATUSID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HaulierID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.HAULIERID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HaulierTypeID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.HAULIERTYPEID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LoadTypeID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.LOADTYPEID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' SalesOrderLoadID uses the same field constant that is passed below as the Grid
        ' constructor's third argument.
        Grid_Columns.SalesOrderLoadID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SALESORDERLOADID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.TRAFFICLIGHTID, ColumnType.Decimal, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns from here on are BrowseOnly and carry "Consignment Loads" in the
        ' fourteenth argument. Load No is Decimal. The custom pattern "################0" prints
        ' at least one digit with no decimals or group separators, so 42 shows as 42 and 0 as 0.
        Grid_Columns.LoadNo = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.LOADNO, ColumnType.Decimal, "Load No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' Visible Text columns carry a number in the eleventh argument: 15, 25 or 50. The Decimal
        ' and date columns pass Nothing there.
        Grid_Columns.LoadTypeName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.LOADTYPENAME, ColumnType.Text, "Load Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The date columns are declared as Text yet pass "dd MMM yyyy" in both format positions
        ' and are centred. That pattern gives a two-digit day, an abbreviated month name and a
        ' four-digit year. The vbCrLf splits the header onto two lines.
        Grid_Columns.ScheduledCollectionDate = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SCHEDULEDCOLLECTIONDATE, ColumnType.Text, "Scheduled" & vbCrLf & "Collection Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.ScheduledDeliveryDate = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SCHEDULEDDELIVERYDATE, ColumnType.Text, "Scheduled" & vbCrLf & "Delivery Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.OriginatorClientNameText = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.ORIGINATORCLIENTNAMETEXT, ColumnType.Text, "Originator", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HaulierTypeName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.HAULIERTYPENAME, ColumnType.Text, "Haulier Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HaulierName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.HAULIERNAME, ColumnType.Text, "Haulier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HaulierBookingRef = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.HAULIERBOOKINGREF, ColumnType.Text, "Haulier" & vbCrLf & "Booking Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.VehicleReg = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.VEHICLEREG, ColumnType.Text, "Vehicle Reg", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 15, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DriverName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.DRIVERNAME, ColumnType.Text, "Driver Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 50, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only column with a summary, and the only right-aligned one. ColumnSummaryType.Sum
        ' totals the counts over the rows, so rows with 3, 2 and 5 orders give 10. "n0" drops
        ' decimals and adds group separators, so 1234 shows as 1,234 in cultures that group with
        ' commas.
        Grid_Columns.SalesOrderCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SALESORDERCOUNT, ColumnType.Decimal, "No of" & vbCrLf & "Orders", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.LastUpdatedText = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.BrowseOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Separator column 5 wide, pinned right. It is declared just before the status and edit
        ' columns, which are also pinned right.
        Grid_Columns.PreSeparator125623 = New GridColumn("PreSeparator125623", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.BrowseOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Load Status is the only data column pinned right. Pinning keeps it in view beside the
        ' edit button while the other columns scroll.
        Grid_Columns.SalesOrderLoadStatusName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SALESORDERLOADSTATUSNAME, ColumnType.Text, "Load Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.BrowseOnly, False, False, False, False, 25, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Button column whose name does not come from the data layer, with caption ">>", width
        ' 29 and permission None. It is the only column passing True in the seventh argument.
        Grid_Columns.EditSalesOrderLoadButton = New GridColumn("GRID_EDITSALESORDERLOADBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Consignment Loads", ColumnSummaryType.[Nothing], Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receives the column structure's type rather than a list of columns, plus the load ID
        ' field name. Because the column properties are Shared, whatever the most recent
        ' constructor run assigned is what that type exposes.
        _Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLoad_List.Fields.SALESORDERLOADID, PermissionType.None, False, False, True, False, False, False, "Consignment Loads", False, Nothing, Nothing, Nothing, False, False)


        ' The strip holds a single tab. The string "Grid" matches the Name given to GridTab.
        _Tabs = New TabStrip(New List(Of Tab)({_GridTab}), "Grid")
        ' Must run after _Tabs is assigned, since Me.Tabs reads that same backing field. The
        ' stored configuration is passed through here.
        Me.Tabs.UseCustomKeyHandlers(_cfg)


    End Sub
    ''' <summary>
    ''' Holds the column definitions as Shared properties, so there is one set per application
    ''' domain rather than one per Fields instance. Friend access limits it to this assembly, and
    ''' the shown code uses it only through its type and its shared members.
    ''' </summary>
    Friend Structure Grid_Columns

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property FilterConsignmentClientID As GridColumn
        Public Shared Property FilterSalesOrderID As GridColumn
        Public Shared Property FilterSalesOrderLoadStatusID As GridColumn
        Public Shared Property HaulierID As GridColumn
        Public Shared Property HaulierTypeID As GridColumn
        Public Shared Property LoadTypeID As GridColumn
        Public Shared Property SalesOrderLoadID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property LoadNo As GridColumn
        Public Shared Property LoadTypeName As GridColumn
        Public Shared Property ScheduledCollectionDate As GridColumn
        Public Shared Property ScheduledDeliveryDate As GridColumn
        Public Shared Property OriginatorClientNameText As GridColumn
        Public Shared Property HaulierTypeName As GridColumn
        Public Shared Property HaulierName As GridColumn
        Public Shared Property HaulierBookingRef As GridColumn
        Public Shared Property VehicleReg As GridColumn
        Public Shared Property DriverName As GridColumn
        Public Shared Property SalesOrderCount As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property PreSeparator125623 As GridColumn
        Public Shared Property SalesOrderLoadStatusName As GridColumn
        ''' <summary>
        ''' Keep these declarations in step with the constructor's assignments, because a property
        ''' declared here but never assigned stays Nothing.
        ''' </summary>
        Public Shared Property EditSalesOrderLoadButton As GridColumn

    End Structure

End Class
End Namespace

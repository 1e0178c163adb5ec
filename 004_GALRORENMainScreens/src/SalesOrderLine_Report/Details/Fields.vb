' Builds, in one constructor, every control for a client summary report screen: header labels,
' filter-panel buttons and labels, ten filter inputs with their labels, two export buttons, one
' tab, a tab strip and a summary grid with its columns. Each control is created with its caption,
' styling and a permission type or security group, then exposed as a public property for the
' screen code that consumes this IFields implementation. The grid's columns live in Shared
' properties of a nested class and are all assigned before the Grid is built from that class's
' type. The stored configuration is read only at the end, to set key handling on the tab strip.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.BaseObjects
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_Report.Details
''' <summary>
''' Every control property is assigned inside the constructor, so none of them is Nothing once
''' construction returns. All are read-write, so a caller can replace a control after construction,
''' and the replacement is what later readers of the property get.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Cfg"
    ''' <summary>
    ''' Assigned once from the constructor argument and read only when the tab strip's custom key
    ''' handlers are set up. Being ReadOnly, it can be set nowhere but the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Pre-defined Controls"

    'Header Panel
    Public Property HeaderPanelTitleLabel As Label
    ''' <summary>
    ''' Created with font and colour but no caption, and nothing in this class gives it one, so it
    ''' shows no text until a caption is assigned after construction.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' Its caption is built once, at construction, from the current user's display name and role,
    ''' so it does not follow a change of user made after this object exists.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

    'Filter Panel
    Public Property FilterPanelClearButton As Button
    ''' <summary>
    ''' The Filter and Clear buttons are plain buttons here; this class wires no handlers to them,
    ''' so clicking either does nothing until handlers are attached elsewhere.
    ''' </summary>
    Public Property FilterPanelFilterButton As Button
    ''' <summary>
    ''' The expanded and collapsed labels carry the same "Filters" caption and differ only in
    ''' orientation; changing the caption on one without the other would show different text
    ''' depending on panel state.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    ''' <summary>
    ''' Collapse and expand are two separate buttons with "&lt;&lt;" and "&gt;&gt;" captions and the
    ''' same height, not one toggling button.
    ''' </summary>
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' Starts with an empty caption, so it displays nothing until a message is written into it.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    'Tabs
    Public Property AppScreenID As Integer? = 4363
    ''' <summary>
    ''' Holds the strip built at the very end of the constructor, which lists the single tab below,
    ''' so it stays Nothing until construction finishes.
    ''' </summary>
    Public Property Tabs As TabStrip
    ''' <summary>
    ''' Its Name string is repeated as the second TabStrip argument; the two must be changed
    ''' together.
    ''' </summary>
    Public Property SalesOrderLine_Summary_ReportTab As Tab

    'Header Button
    Public Property ExportSalesOrderLine_AssetSummaryButton As Button
    Public Property ExportSalesOrderLine_AssetBreakdownButton As Button

    'Filters
    Public Property ConsignmentClientIDFilterComboBox As ComboBox
    Public Property ConsignmentClientIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Asset type and model are independent combo boxes here; this class sets up no link between
    ''' what one offers and the other.
    ''' </summary>
    Public Property AssetTypeIDFilterComboBox As ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As Label

    Public Property AssetModelIDFilterComboBox As ComboBox
    Public Property AssetModelIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The service type and service contract filters repeat the same pattern as the asset filters,
    ''' with the "Filter" prefix kept in their property and Name strings.
    ''' </summary>
    Public Property FilterServiceTypeIDFilterComboBox As ComboBox
    Public Property FilterServiceTypeIDFilterComboBox_Label As Label

    Public Property FilterServiceContractIDFilterComboBox As ComboBox
    Public Property FilterServiceContractIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The sales order filter is a text box plus a separate nullable ID and a "&gt;&gt;" button
    ''' rather than a combo box; nothing in this class ties the text shown in the box to
    ''' FilterSalesOrderID.
    ''' </summary>
    Public Property FilterSalesOrderIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Nothing until something assigns it; this class never does, so a freshly built object has no
    ''' sales order ID set.
    ''' </summary>
    Public Property FilterSalesOrderID As Integer?
    ''' <summary>
    ''' Created with only a caption; its height, name and permissions stay at whatever the control
    ''' type defaults to.
    ''' </summary>
    Public Property FilterSalesOrderIDFilterSelector_Button As Button
    Public Property FilterSalesOrderIDFilterSelector_Label As Label

    ''' <summary>
    ''' The four date pickers form two From/To pairs with identical format and bounds, so each pair
    ''' can cover the whole allowed range.
    ''' </summary>
    Public Property CheckedInDateFromFilterDatePicker As DatePicker
    Public Property CheckedInDateFromFilterDatePicker_Label As Label

    Public Property CheckedInDateToFilterDatePicker As DatePicker
    Public Property CheckedInDateToFilterDatePicker_Label As Label

    ''' <summary>
    ''' The actual-delivery pickers are captioned "Arrival Date" on screen; the property and Name
    ''' strings keep the delivery wording.
    ''' </summary>
    Public Property ActualDeliveryDateFromFilterDatePicker As DatePicker
    Public Property ActualDeliveryDateFromFilterDatePicker_Label As Label

    Public Property ActualDeliveryDateToFilterDatePicker As DatePicker
    Public Property ActualDeliveryDateToFilterDatePicker_Label As Label

    'Grids
    Public Property SalesOrderLine_Summary_ReportGrid As Grid

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Steps run in a fixed order: configuration, header, filter panel, tab, export buttons,
    ''' filters, grid columns, grid, tab strip. The columns must be assigned before the Grid
    ''' receives their class's type, and the tab must exist before the TabStrip lists it; moving
    ''' either step earlier would pass Nothing to the later constructors. The key handlers are
    ''' attached last because they are called on the finished strip.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        '***************************************
        'CfG
        '***************************************
        Me._cfg = configuration

        '***************************************
        'Create Header Panel Controls
        '***************************************
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .Caption = "Client Summary Report"}                    'Appears on the Header Panel Screen Title
        ' Yellow at 12 points, set apart from the white 14-point title above it; it starts empty.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow}                                               'Appears on the Header Panel Current Tab name
        ' AutoSize is off so the label keeps the box that layout gives it, and TopRight alignment
        ' then places the text in that box's upper right corner. VB's & operator treats a Nothing
        ' name or role as an empty string, so a display name D with no role becomes "D - " rather
        ' than raising an error.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25!),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }

        '***************************************
        'Create Filter Panel Controls
        '***************************************
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White}                'Appears on the Filter Panel when Expanded
        ' Same caption and font as the expanded label, but drawn vertically so it fits a narrow
        ' collapsed panel.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .TextOrientation = Orientation.Vertical}  'Appears on the Filter Panel when Collapsed
        ' All four filter-panel buttons share height 29, matching the export buttons further down,
        ' so they line up in a row.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}                                                                                         'Collapse Filter Panel Button
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}                                                                                           'Expand Filter Panel Button
        ' The ampersand follows the WinForms access-key convention: F here, L in "C&lear", A in
        ' "Summ&ary" and B in "&Breakdown". The four letters are distinct, which keeps each
        ' shortcut unambiguous; a new caption should pick an unused letter.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}                                                                                      'Apply Filter Constraints
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}                                                                                        'Remove Filter Constraints
        ' The three-argument FromArgb overload takes red, green and blue components and sets alpha
        ' to 255, so the text is fully opaque.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = System.Drawing.Color.FromArgb(&HFF, &HF7, &H5B)
        }
        ' These three panel labels get DesignPermissionType Update, the same as most filter
        ' controls below; only the sales order text box and its label use Read.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Update
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Update
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Update

        '***************************************
        'Create Tabs
        '***************************************
        SalesOrderLine_Summary_ReportTab = New Tab With {.Name = "SalesOrderLine_Summary_Report", .Caption = "Summary Data"}
        ' "Client Reports" is the one security group string used by the tab, both export buttons,
        ' the grid and every visible column; changing it in one place but not the others would put
        ' those controls under different groups.
        SalesOrderLine_Summary_ReportTab.ControlPermissions.SecurityGroup = "Client Reports"

        '***************************************
        'Create Filter Group Buttons (on Header Panel)
        '***************************************
        ExportSalesOrderLine_AssetSummaryButton = New Button With {
            .Caption = "Export Summ&ary Data to CSV",
            .Name = "ExportSalesOrderLine_AssetSummary",
            .Height = 29,
            .IsDataAction = False
        }
        ' IsDataAction is False on both export buttons; the same security group as the tab is
        ' applied after construction because it lives on ControlPermissions rather than in the
        ' initializer.
        ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.SecurityGroup = "Client Reports"

        ' Built the same way as the summary export button, differing only in caption, access key
        ' and Name.
        ExportSalesOrderLine_AssetBreakdownButton = New Button With {
            .Caption = "Export Asset &Breakdown to CSV",
            .Name = "ExportSalesOrderLine_AssetBreakdown",
            .Height = 29,
            .IsDataAction = False
        }
        ' Same group as its sibling, so both export buttons are governed by one setting.
        ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.SecurityGroup = "Client Reports"

        '***************************************
        'Create Filters
        '***************************************
        'Filters - Client Info
        ConsignmentClientIDFilterComboBox = New ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ' Every filter follows one pattern: create the control with a Name equal to its property
        ' name and IsFilter set, set its DesignPermissionType, then create a label with
        ' IsFilterLabel set and give it the same permission type. Keeping the pair's permissions
        ' equal keeps a label and its input in the same state.
        ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        ' The asterisk in the caption mirrors IsRequired on the combo box; it is plain text, so
        ' removing the requirement means editing both.
        ConsignmentClientIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Client: *"}
        ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Created without IsRequired, so leaving this filter empty is allowed; the same holds for
        ' every filter below.
        AssetTypeIDFilterComboBox = New ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        AssetTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Same pattern as the asset type filter, with a shorter "Model:" caption.
        AssetModelIDFilterComboBox = New ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        AssetModelIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        'Filters - Service Info
        FilterServiceTypeIDFilterComboBox = New ComboBox With {.Name = "FilterServiceTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Update permission, matching the other combo box filters.
        FilterServiceTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        FilterServiceTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Service Type:"}
        FilterServiceTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        FilterServiceContractIDFilterComboBox = New ComboBox With {.Name = "FilterServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' Service contract repeats the service type pattern exactly apart from names and caption.
        FilterServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        FilterServiceContractIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Service Contract:"}
        FilterServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Given Read instead of Update, unlike every other filter control; its label below gets
        ' Read as well so the pair stays consistent.
        FilterSalesOrderIDFilterSelector = New NonMaskedTextBox With {.Name = "FilterSalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
        FilterSalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        FilterSalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Order:"}
        ' Read here matches the text box above it; the two must change together.
        FilterSalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
        ' The ">>" caption is the same one used by the filter panel's expand button, so the two
        ' are told apart only by position.
        FilterSalesOrderIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' CDate parses the bound strings with the current culture; because day and month are both
        ' 01 in each, the same value results whether the culture reads day or month first.
        ' FormatString puts the day before the month on display regardless of culture.
        CheckedInDateFromFilterDatePicker = New DatePicker With {.Name = "CheckedInDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        CheckedInDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        CheckedInDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Checked In Date From:"}
        CheckedInDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Shares format and bounds with its From partner, so any From value has a valid To value
        ' on or after it within the range.
        CheckedInDateToFilterDatePicker = New DatePicker With {.Name = "CheckedInDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        CheckedInDateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        CheckedInDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Checked In Date To:"}
        CheckedInDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Same bounds and format as the check-in pickers; only the names and captions differ.
        ActualDeliveryDateFromFilterDatePicker = New DatePicker With {.Name = "ActualDeliveryDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        ActualDeliveryDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        ActualDeliveryDateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Arrival Date From:"}
        ActualDeliveryDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        ' Closes the second From/To pair; like the first, the pair is two independent pickers with
        ' no link set up between them here.
        ActualDeliveryDateToFilterDatePicker = New DatePicker With {.Name = "ActualDeliveryDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        ActualDeliveryDateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
        ActualDeliveryDateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Arrival Date To:"}
        ActualDeliveryDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Update

        '***************************************
        'Create Grid Columns
        '***************************************
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The six COLUMN_* entries, this one and its neighbours, are Text columns with
        ' PermissionType Hidden, no header and no security group, so they travel with the grid's
        ' rows without being shown.
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only hidden column given a fourth argument (21) and pinned Left; it still stays out
        ' of view while its permission is Hidden.
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The six ID columns take their names from SalesOrderLine_Summary_ReportList.Fields
        ' constants, are Numeric and Hidden, and pass Nothing for header and group, so they hold
        ' values in the grid without a visible column.
        SalesOrderLine_Summary_ReportGrid_Columns.AssetModelID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.ASSETMODELID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.ASSETTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same CONSIGNMENTCLIENTID constant is passed to the Grid constructor below; renaming
        ' the field means both uses change with it.
        SalesOrderLine_Summary_ReportGrid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CONSIGNMENTCLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.FilterSalesOrderID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.FILTERSALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.FilterServiceContractID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.FILTERSERVICECONTRACTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.FilterServiceTypeID = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.FILTERSERVICETYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits each header onto two lines, here "Asset" over "Type". Pinned Left with
        ' Telerik's PinnedColumnPosition, the two name columns stay in view while the numeric
        ' columns scroll horizontally.
        SalesOrderLine_Summary_ReportGrid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Pinned Left like the asset type column; its eleventh argument is 50 where the asset type
        ' column's is 25.
        SalesOrderLine_Summary_ReportGrid_Columns.AssetModelName = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only separator pinned Left, so the pinned block of two name columns ends with a gap
        ' before the scrolling counts; every later separator is unpinned.
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106912 = New GridColumn("PostSeparator106912", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Count columns share one pattern: Numeric, fourth argument 60, right-aligned,
        ' ColumnSummaryType.Sum and "n0" formats. Read as a .NET standard format string, n0 shows
        ' 1234 as 1,234 with the culture's group separator and no decimals, so summed totals stay
        ' whole numbers.
        SalesOrderLine_Summary_ReportGrid_Columns.ConsignmentArrivedWaitingCheckInCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CONSIGNMENTARRIVEDWAITINGCHECKINCOUNT, ColumnType.Numeric, "Consignment Arrived" & vbCrLf & "Waiting Check In", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Percentage columns use 90 in place of 60, "p2" formats and ColumnSummaryType.None. As a
        ' .NET format string p2 multiplies by 100 and keeps two decimals, so a stored 0.4567 shows
        ' as 45.67 % while a stored 45.67 would show as 4,567.00 %. No sum is taken because
        ' per-row shares do not add: two rows at 50 % would total a meaningless 100 %.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalConsignmentArrivedPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALCONSIGNMENTARRIVEDPERCENTAGE, ColumnType.Numeric, "Consignment Arrived" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        ' Separator columns are named PostSeparator plus a number, use ColumnType.Separator,
        ' fourth argument 5, and no header or group; each name must match a Shared property of the
        ' same name below.
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator107200 = New GridColumn("PostSeparator107200", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Service contract counts and their percentage form a block like the consignment arrived
        ' block before it.
        SalesOrderLine_Summary_ReportGrid_Columns.CheckedInServiceContractReqCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CHECKEDINSERVICECONTRACTREQCOUNT, ColumnType.Numeric, "Checked In Service" & vbCrLf & "Contract Req", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.CheckedInServiceContractReqPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CHECKEDINSERVICECONTRACTREQPERCENTAGE, ColumnType.Numeric, "Checked In Service" & vbCrLf & "Contract Req (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator121285 = New GridColumn("PostSeparator121285", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Its header reads "Check In" while its neighbours read "Checked In"; the header text is
        ' free-standing, so the field constant, not the caption, decides which data fills it.
        SalesOrderLine_Summary_ReportGrid_Columns.CheckInPhotoCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CHECKINPHOTOCOUNT, ColumnType.Numeric, "Check In" & vbCrLf & "Photo Taken", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.CheckedInPhotoReqCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CHECKEDINPHOTOREQCOUNT, ColumnType.Numeric, "Checked In" & vbCrLf & "Photo Req", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' One percentage follows two photo counts; which count it relates to is decided by the
        ' data source, since this class computes no percentages.
        SalesOrderLine_Summary_ReportGrid_Columns.CheckedInPhotoReqPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.CHECKEDINPHOTOREQPERCENTAGE, ColumnType.Numeric, "Checked In" & vbCrLf & "Photo Req (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator119203 = New GridColumn("PostSeparator119203", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The WIP block has two part counts followed by a total and a percentage.
        SalesOrderLine_Summary_ReportGrid_Columns.WIPWaitingProcessingCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.WIPWAITINGPROCESSINGCOUNT, ColumnType.Numeric, "WIP Waiting" & vbCrLf & "Processing", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.WIPWaitingDecisionCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.WIPWAITINGDECISIONCOUNT, ColumnType.Numeric, "WIP Waiting" & vbCrLf & "Decision", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The WIP total is read from its own field and summed like any count; this class does no
        ' arithmetic across columns, so it never checks the total against the two parts.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalWIPCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALWIPCOUNT, ColumnType.Numeric, "WIP" & vbCrLf & "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalWIPPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALWIPPERCENTAGE, ColumnType.Numeric, "WIP" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106935 = New GridColumn("PostSeparator106935", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Transferred is the one block with a single count and its percentage.
        SalesOrderLine_Summary_ReportGrid_Columns.TransferredCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TRANSFERREDCOUNT, ColumnType.Numeric, "Transferred", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalTransferredPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALTRANSFERREDPERCENTAGE, ColumnType.Numeric, "Transferred" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator113236 = New GridColumn("PostSeparator113236", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Return-to-other-party repeats the outstanding, dispatched, total, percentage layout also
        ' used by scrap and refurbished.
        SalesOrderLine_Summary_ReportGrid_Columns.ReturnToOtherPartyOutstandingCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.RETURNTOOTHERPARTYOUTSTANDINGCOUNT, ColumnType.Numeric, "Return To Other Party" & vbCrLf & "Outstanding", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.ReturnToOtherPartyDispatchedCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.RETURNTOOTHERPARTYDISPATCHEDCOUNT, ColumnType.Numeric, "Return To Other Party" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalReturnToOtherPartyCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOOTHERPARTYCOUNT, ColumnType.Numeric, "Return To Other Party" & vbCrLf & "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Closes the block with the usual "p2" percentage and no summary.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalReturnToOtherPartyPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOOTHERPARTYPERCENTAGE, ColumnType.Numeric, "Return To Other Party" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106931 = New GridColumn("PostSeparator106931", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Scrap uses waiting and destroyed in place of outstanding and dispatched, but the same
        ' count-then-total-then-percentage order.
        SalesOrderLine_Summary_ReportGrid_Columns.ScrapWaitingCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.SCRAPWAITINGCOUNT, ColumnType.Numeric, "Scrap" & vbCrLf & "Waiting", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.ScrapDestroyedCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.SCRAPDESTROYEDCOUNT, ColumnType.Numeric, "Scrap" & vbCrLf & "Destroyed", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalScrapCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALSCRAPCOUNT, ColumnType.Numeric, "Scrap" & vbCrLf & "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Percentage closing the scrap block, formatted and unsummed like the others.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalScrapPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALSCRAPPERCENTAGE, ColumnType.Numeric, "Scrap" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106933 = New GridColumn("PostSeparator106933", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Return-to-manufacturer has three part counts, one more than the blocks above:
        ' outstanding, outstanding in stock cages, and dispatched.
        SalesOrderLine_Summary_ReportGrid_Columns.ReturnToManufacturerOutstandingCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTUREROUTSTANDINGCOUNT, ColumnType.Numeric, "Return To Manufacturer" & vbCrLf & "Outstanding", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Its header adds "(Stock Cages)" to the outstanding caption, which is the only thing
        ' telling it apart from the column before it on screen.
        SalesOrderLine_Summary_ReportGrid_Columns.ReturnToManufacturerLocationCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTURERLOCATIONCOUNT, ColumnType.Numeric, "Return To Manufacturer" & vbCrLf & "Outstanding (Stock Cages)", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.ReturnToManufacturerDispatchedCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.RETURNTOMANUFACTURERDISPATCHEDCOUNT, ColumnType.Numeric, "Return To Manufacturer" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalReturnToManufacturerCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOMANUFACTURERCOUNT, ColumnType.Numeric, "Return To Manufacturer" & vbCrLf & "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Percentage closing the return-to-manufacturer block.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalReturnToManufacturerPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALRETURNTOMANUFACTURERPERCENTAGE, ColumnType.Numeric, "Return To Manufacturer" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106929 = New GridColumn("PostSeparator106929", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Refurbished mirrors the return-to-manufacturer block exactly, including the stock-cages
        ' column.
        SalesOrderLine_Summary_ReportGrid_Columns.RefurbishedOutstandingCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDOUTSTANDINGCOUNT, ColumnType.Numeric, "Refurbished" & vbCrLf & "Outstanding", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Same "(Stock Cages)" caption pattern as the return-to-manufacturer location count.
        SalesOrderLine_Summary_ReportGrid_Columns.RefurbishedLocationCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDLOCATIONCOUNT, ColumnType.Numeric, "Refurbished" & vbCrLf & "Outstanding (Stock Cages)", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.RefurbishedDispatchedCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.REFURBISHEDDISPATCHEDCOUNT, ColumnType.Numeric, "Refurbished" & vbCrLf & "Dispatched", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.TotalRefurbishedCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALREFURBISHEDCOUNT, ColumnType.Numeric, "Refurbished" & vbCrLf & "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Percentage closing the refurbished block.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalRefurbishedPercentage = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALREFURBISHEDPERCENTAGE, ColumnType.Numeric, "Refurbished" & vbCrLf & "Total (%)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106927 = New GridColumn("PostSeparator106927", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The grand total stands alone between two separators and is summed like every other
        ' count.
        SalesOrderLine_Summary_ReportGrid_Columns.TotalCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.TOTALCOUNT, ColumnType.Numeric, "Total", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        SalesOrderLine_Summary_ReportGrid_Columns.PostSeparator106925 = New GridColumn("PostSeparator106925", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The two storage counts end the grid with no trailing separator; with no percentage
        ' beside them, both are summed.
        SalesOrderLine_Summary_ReportGrid_Columns.InStorageCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.INSTORAGECOUNT, ColumnType.Numeric, "Assets In" & vbCrLf & "Storage", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' Last column assigned, so it must stay before the Grid construction that follows; a
        ' column assigned after that point would be missing when the Grid reads the column class.
        SalesOrderLine_Summary_ReportGrid_Columns.InStockNotInStorageCount = New GridColumn(SalesOrderLine_Summary_ReportList.Fields.INSTOCKNOTINSTORAGECOUNT, ColumnType.Numeric, "Assets In Stock," & vbCrLf & "Not In Storage", 60, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Reports", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        '***************************************
        'Create Grids
        '***************************************
        SalesOrderLine_Summary_ReportGrid = New Grid("SalesOrderLine_Summary_ReportGrid", GetType(SalesOrderLine_Summary_ReportGrid_Columns), SalesOrderLine_Summary_ReportList.Fields.CONSIGNMENTCLIENTID, PermissionType.Update, False, False, False, False, False, False, "Client Reports", False, Nothing, Nothing, Nothing, False, False)

        '***************************************
        'Tabs
        '***************************************
        Tabs = New TabStrip(New List(Of Tab)(New Tab() {SalesOrderLine_Summary_ReportTab}), "SalesOrderLine_Summary_Report")
        ' Called on the strip just built, with the configuration kept in _cfg; this is the only
        ' place _cfg is read, and it must come after Tabs is assigned or the call would be made on
        ' Nothing.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

#Region "Create Grids"

    ''' <summary>
    ''' Friend, so visible only inside this assembly. Its properties are Shared yet assigned in the
    ''' Fields constructor, so building a second Fields replaces the GridColumn objects, and later
    ''' reads of these properties see the newest instance's columns. Declaration order here matches
    ''' assignment order in the constructor; keeping the two in step makes a missing assignment easy
    ''' to spot.
    ''' </summary>
    Friend Class SalesOrderLine_Summary_ReportGrid_Columns
        ''' <summary>
        ''' The six COLUMN_* properties are the hidden Text columns, each with a name string
        ''' matching its property name.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' The ID properties map to the hidden Numeric columns named by
        ''' SalesOrderLine_Summary_ReportList.Fields constants.
        ''' </summary>
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ConsignmentClientID As GridColumn
        Public Shared Property FilterSalesOrderID As GridColumn
        Public Shared Property FilterServiceContractID As GridColumn
        Public Shared Property FilterServiceTypeID As GridColumn
        ''' <summary>
        ''' The two name properties back the only visible columns pinned Left.
        ''' </summary>
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        ''' <summary>
        ''' Each PostSeparator property must match the name string given to its column, since only
        ''' that string ties a separator to its slot.
        ''' </summary>
        Public Shared Property PostSeparator106912 As GridColumn
        Public Shared Property ConsignmentArrivedWaitingCheckInCount As GridColumn
        Public Shared Property TotalConsignmentArrivedPercentage As GridColumn
        Public Shared Property PostSeparator107200 As GridColumn
        Public Shared Property CheckedInServiceContractReqCount As GridColumn
        Public Shared Property CheckedInServiceContractReqPercentage As GridColumn
        Public Shared Property PostSeparator121285 As GridColumn
        Public Shared Property CheckInPhotoCount As GridColumn
        Public Shared Property CheckedInPhotoReqCount As GridColumn
        Public Shared Property CheckedInPhotoReqPercentage As GridColumn
        Public Shared Property PostSeparator119203 As GridColumn
        Public Shared Property WIPWaitingProcessingCount As GridColumn
        Public Shared Property WIPWaitingDecisionCount As GridColumn
        Public Shared Property TotalWIPCount As GridColumn
        Public Shared Property TotalWIPPercentage As GridColumn
        Public Shared Property PostSeparator106935 As GridColumn
        Public Shared Property TransferredCount As GridColumn
        Public Shared Property TotalTransferredPercentage As GridColumn
        Public Shared Property PostSeparator113236 As GridColumn
        Public Shared Property ReturnToOtherPartyOutstandingCount As GridColumn
        Public Shared Property ReturnToOtherPartyDispatchedCount As GridColumn
        Public Shared Property TotalReturnToOtherPartyCount As GridColumn
        Public Shared Property TotalReturnToOtherPartyPercentage As GridColumn
        Public Shared Property PostSeparator106931 As GridColumn
        Public Shared Property ScrapWaitingCount As GridColumn
        Public Shared Property ScrapDestroyedCount As GridColumn
        Public Shared Property TotalScrapCount As GridColumn
        Public Shared Property TotalScrapPercentage As GridColumn
        Public Shared Property PostSeparator106933 As GridColumn
        Public Shared Property ReturnToManufacturerOutstandingCount As GridColumn
        Public Shared Property ReturnToManufacturerLocationCount As GridColumn
        Public Shared Property ReturnToManufacturerDispatchedCount As GridColumn
        Public Shared Property TotalReturnToManufacturerCount As GridColumn
        Public Shared Property TotalReturnToManufacturerPercentage As GridColumn
        Public Shared Property PostSeparator106929 As GridColumn
        Public Shared Property RefurbishedOutstandingCount As GridColumn
        Public Shared Property RefurbishedLocationCount As GridColumn
        Public Shared Property RefurbishedDispatchedCount As GridColumn
        Public Shared Property TotalRefurbishedCount As GridColumn
        Public Shared Property TotalRefurbishedPercentage As GridColumn
        Public Shared Property PostSeparator106927 As GridColumn
        ''' <summary>
        ''' The grand total property sits between two separators, as in the assignment order.
        ''' </summary>
        Public Shared Property TotalCount As GridColumn
        Public Shared Property PostSeparator106925 As GridColumn
        Public Shared Property InStorageCount As GridColumn
        ''' <summary>
        ''' Last property; a new column needs both a property here and an assignment in the
        ''' constructor before the Grid is built, or it stays Nothing.
        ''' </summary>
        Public Shared Property InStockNotInStorageCount As GridColumn

    End Class

#End Region

End Class
End Namespace

' Builds, in a single constructor, every control for a client price list screen: header labels, a
' collapsible filter panel and its inputs, toolbar buttons, one tab, and a grid whose columns live
' in the nested Grid_Columns structure. The constructor only creates and configures objects. It
' adds no handlers, loads no data and places nothing in a container. Order inside it matters:
' columns that other columns point to are built first, and all columns are assigned before the
' grid receives the Grid_Columns type. The column definitions are Shared, so every instance of
' this class writes to the same column objects.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace ClientPrice.List
''' <summary>
''' Each control is exposed as a public read-write property so a caller can reach it by name. Inside
''' this class an unqualified Fields means this class itself, which is why the data-layer field
''' names below are reached through the full Common.DAL.Silos.ClientPrice_List.Fields path.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Set once from the constructor argument and ReadOnly afterwards. Within this class its one
    ''' use is as the argument to Tabs.UseCustomKeyHandlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The title label gets a fixed caption and the subtitle label is created without one. The
    ''' user-info label is filled from the current user when the object is built.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The Filter and Clear buttons share Height 29 with the toolbar buttons. The collapse and
    ''' expand buttons are paired with the two Filters labels, one horizontal and one vertical.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Unlike the other filter labels it is not marked IsFilterLabel. It starts with no text, uses
    ''' a smaller font with the second GetFont flag set, and has an explicit RGB colour instead of a
    ''' named one.
    ''' </summary>
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Nullable, but the constructor assigns it every time, so it holds a value when New returns
    ''' unless a caller later clears it.
    ''' </summary>
    Public Property AppScreenID As Integer?

    ''' <summary>
    ''' Contains only GridTab. It is created near the end of the constructor, after the grid, and
    ''' then given the configuration through UseCustomKeyHandlers.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    ''' <summary>
    ''' All toolbar button captions carry an ampersand on distinct letters (C, S, A, B, P), and the
    ''' filter panel uses F and L. By Windows Forms convention the ampersand marks an Alt access
    ''' key, so a new caption should use a letter that is not already taken.
    ''' </summary>
    Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property AddClientPriceButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property AddClientPriceItemButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property ExportToExcelButton As RalnoRo.WinForms.Controls.Buttons.Button

    'Filters
    Public Property FromDateFilterDatePicker As DatePicker
    ''' <summary>
    ''' Each filter input has a matching _Label property. The labels of the two required filters end
    ''' in an asterisk, which matches IsRequired on their inputs.
    ''' </summary>
    Public Property FromDateFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Required, like the date picker. Every other filter input below leaves IsRequired unset.
    ''' </summary>
    Public Property ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Optional filter combos all follow one pattern. Each is created with a Name equal to its
    ''' property name, IsFilter set, Height 23, and a white IsFilterLabel caption ending in a colon.
    ''' </summary>
    Public Property InvoiceLineTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property InvoiceLineTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property SmartMeterGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SmartMeterGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property HazardGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property HazardGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AssetModelIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The has and has-not conditions are two independent check boxes, each with its own label,
    ''' rather than one tri-state control. They mirror the hidden HasClientPriceItem and
    ''' HasNoClientPriceItem grid columns.
    ''' </summary>
    Public Property HasClientPriceItemFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasClientPriceItemFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    Public Property HasNoClientPriceItemFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasNoClientPriceItemFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Built near the end of the constructor from the Grid_Columns type. For that reason every
    ''' column property must already be assigned when it is created.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    ' --- Layout
    Public Sub New(configuration As Configuration)
        ' The screen identifier is a literal assigned on each construction. It is not read from
        ' the configuration argument.
        AppScreenID = 5862
        ' Stored before any control is built. The last statement of the constructor hands it to
        ' the tab strip.
        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Client Prices"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' The caption is concatenated once, here, from the display name and role of
        ' WFSV.CurrentUser, joined as "DisplayName - UserRole". A later change of user is not
        ' reflected, and CurrentUser must be set before construction or the member access throws.
        ' AutoSize is off and the alignment is TopRight, so the text sits against the right edge
        ' of whatever width the label is given.
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}
        ' The expanded and collapsed labels share the caption "Filters". Only the collapsed one
        ' turns its text vertical, so it fits the narrow strip the panel shrinks to.
        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White}
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' Collapse and expand are two separate buttons with opposite arrow captions, not one
        ' toggling button.
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' The validation label starts blank. Its colour is set with explicit RGB values instead of
        ' the System.Drawing.Color name used for the other labels.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Design permission Write is given to the filter panel labels and later to every filter
        ' input and label. The header labels and the four filter panel buttons get no permission
        ' setting here.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' The Name "Grid" must match the second argument passed to TabStrip at the end of the
        ' constructor. That argument names the same tab.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Prices"}
        ' The literal "Client Prices" recurs on the tab, Save, Add, Export, each visible grid
        ' column and the grid itself. Renaming the group means changing every occurrence by hand.
        GridTab.ControlPermissions.SecurityGroup = "Client Prices"

        ' Cancel gets no SecurityGroup and no IsDataAction, unlike Save. Both have DefaultTabStop
        ' turned off, so they are not default tab stops.
        GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Save, Add and Batch Update are flagged IsDataAction. Export sets the flag to False
        ' explicitly, and Cancel leaves it unset.
        GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Client Prices"
        AddClientPriceButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Client Price Definition", .Name = "AddClientPrice", .Height = 29, .IsDataAction = True}
        AddClientPriceButton.ControlPermissions.SecurityGroup = "Client Prices"

        ' This is the only control checked against the "Client Price Batch Update" group rather
        ' than "Client Prices". Its Name and caption differ too: the name says AddClientPriceItem
        ' while the caption says Batch Update.
        AddClientPriceItemButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Batch Update", .Name = "AddClientPriceItem", .Height = 29, .IsDataAction = True}
        AddClientPriceItemButton.ControlPermissions.SecurityGroup = "Client Price Batch Update"

        ' Export is attached to the Client Prices group like the other toolbar actions, but it is
        ' the one marked as not a data action.
        ExportToExcelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Ex&port to Excel", .Name = "ExportToExcel", .Height = 29, .IsDataAction = False}
        ExportToExcelButton.ControlPermissions.SecurityGroup = "Client Prices"


        ' CDate parses with the current culture. Both bounds use 01 for day and month, so
        ' day-first and month-first cultures read them the same way. A bound such as "31/12/2049"
        ' would fail to parse under a month-first culture. The display format dd/MM/yyyy matches
        ' the CurrentFromDate grid column.
        FromDateFilterDatePicker = New DatePicker With {.Name = "FromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
        FromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
        ' The trailing asterisk in the caption is typed by hand. It is not derived from
        ' IsRequired, so the two must be kept in step.
        FromDateFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Price At Date: *"}
        FromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' The client filter is the only required combo. With the date picker, it makes two inputs
        ' that carry IsRequired.
        ClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        ClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Client: *"}
        ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        InvoiceLineTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "InvoiceLineTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        InvoiceLineTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        InvoiceLineTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Invoice Line Type:"}
        InvoiceLineTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type:"}
        AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        SmartMeterGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SmartMeterGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        SmartMeterGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        SmartMeterGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Smart Meter Group:"}
        SmartMeterGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        HazardGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "HazardGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        HazardGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        HazardGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Hazard Group:"}
        HazardGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
        AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model:"}
        AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' Check boxes use the same Name, IsFilter and Height 23 pattern as the combos. Their
        ' labels end in a question mark.
        HasClientPriceItemFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasClientPriceItemFilterCheckBox", .IsFilter = True, .Height = 23}
        HasClientPriceItemFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        HasClientPriceItemFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Has Client Price?:"}
        HasClientPriceItemFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        HasNoClientPriceItemFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasNoClientPriceItemFilterCheckBox", .IsFilter = True, .Height = 23}
        HasNoClientPriceItemFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        HasNoClientPriceItemFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "No Client Price?:"}
        HasNoClientPriceItemFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        '  - Controls on the grid, in the order they appear
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These bookkeeping columns take string literals as names, not data-layer constants. They
        ' pass no caption and PermissionType.None, the same arguments as the hidden data columns
        ' that follow.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error button column is the only bookkeeping column with a width (21) and a pin. It
        ' is pinned Left, so it stays in place when the grid scrolls sideways.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The identifier columns are typed Int and take their names from the data-layer Fields
        ' constants. The grid-to-data mapping therefore follows whatever strings those constants
        ' hold. They carry no caption and PermissionType.None, like the bookkeeping columns.
        Grid_Columns.AssetModelID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ASSETMODELID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ASSETTYPEID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceItemID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEITEMID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' FromDate is a hidden TextBox column. The dated value on screen comes from
        ' CurrentFromDate further down, which has a caption and a date format.
        Grid_Columns.FromDate = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.FROMDATE, ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These check-box columns are referenced later. HasClientPrice is the last argument of
        ' both button columns, and IsCostPlus and IsNotCostPlus become RuleColumn targets. Moving
        ' those later statements above this block would pass or assign Nothing.
        Grid_Columns.HasClientPrice = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.HASCLIENTPRICE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasClientPriceItem = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.HASCLIENTPRICEITEM, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasNoClientPriceItem = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.HASNOCLIENTPRICEITEM, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardGroupID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.HAZARDGROUPID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.INVOICELINETYPEID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsCostPlus = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ISCOSTPLUS, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotCostPlus = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ISNOTCOSTPLUS, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SmartMeterGroupID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.SMARTMETERGROUPID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The traffic light identifier is another Int column with no caption and
        ' PermissionType.None.
        Grid_Columns.TrafficLightID = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.TRAFFICLIGHTID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Visible columns pass a header caption, PermissionType.Read, an integer in the eleventh
        ' position that varies per column, and the "Client Prices" group. Hidden columns pass
        ' Nothing for the same parameters.
        Grid_Columns.ClientName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.InvoiceLineTypeName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.INVOICELINETYPENAME, ColumnType.TextBox, "Invoice Line Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns are 5 wide and read-only, with no caption. Their names are plain
        ' literals that must stay unique, because each becomes a column name. Here a Pre and Post
        ' pair brackets ClientPriceRef.
        Grid_Columns.PreSeparator132153 = New GridColumn("PreSeparator132153", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceRef = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEREF, ColumnType.TextBox, "Client Price Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 53, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator132153 = New GridColumn("PostSeparator132153", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetTypeName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ASSETTYPENAME, ColumnType.TextBox, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf inside the caption splits the header into two lines, "Smart Meter" over
        ' "Group". The Price From Date header uses the same device.
        Grid_Columns.SmartMeterGroupName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.SMARTMETERGROUPNAME, ColumnType.TextBox, "Smart Meter" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 15, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HazardGroupName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.HAZARDGROUPNAME, ColumnType.TextBox, "Hazard Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AssetModelName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.ASSETMODELNAME, ColumnType.TextBox, "Asset Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator131889 = New GridColumn("PostSeparator131889", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is one of only two writable data columns. The minimum and maximum are Long literals
        ' of minus and plus one trillion. The c2 format shows currency in the current culture with
        ' two decimals, so 1234.5 displays as 1,234.50 with that culture's symbol. It is
        ' right-aligned with width 90.
        Grid_Columns.ClientPrice = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CLIENTPRICE, ColumnType.Int, "Client Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, -1000000000000L, 1000000000000L, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The p2 format multiplies by 100 for display, so a stored 0.15 shows as 15.00 % and a
        ' stored 15 shows as 1,500.00 %. The lower bound 0 excludes negative markups. The upper
        ' bound is written as a Double literal, whereas the price column uses Long literals.
        Grid_Columns.MarkupPercent = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.MARKUPPERCENT, ColumnType.Int, "Markup (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, 0, 100000000000.0, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p2", "p2", Nothing)
        ' It sits among the visible columns but is configured like the hidden ones: no caption,
        ' PermissionType.None and no group.
        Grid_Columns.InvoicePriceBasisName = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.INVOICEPRICEBASISNAME, ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' It is read-only, centre-aligned and 90 wide, and passes dd/MM/yyyy twice, matching the
        ' format of the date filter picker.
        Grid_Columns.CurrentFromDate = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.CURRENTFROMDATE, ColumnType.TextBox, "Price" & vbCrLf & "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
        ' A second Pre and Post separator pair is split around the price and date columns.
        ' PostSeparator131889 follows AssetModelName and PreSeparator131887 precedes
        ' LastUpdatedText.
        Grid_Columns.PreSeparator131887 = New GridColumn("PreSeparator131887", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' LastUpdatedText is read-only and passes 25 in the same position as the other text
        ' columns, with no format strings.
        Grid_Columns.LastUpdatedText = New GridColumn(Common.DAL.Silos.ClientPrice_List.Fields.LASTUPDATEDTEXT, ColumnType.TextBox, "Last Updated", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This grid column shares its property name with the toolbar AddClientPriceButton on
        ' Fields, but it is a different object, with the column name GRID_ADDCLIENTPRICEBUTTON. It
        ' is pinned Right, 29 wide and writable. It passes False, True in the seventh and eighth
        ' positions and HasClientPrice as its final argument, so it needs that column assigned
        ' first.
        Grid_Columns.AddClientPriceButton = New GridColumn("GRID_ADDCLIENTPRICEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Write, False, True, False, False, Nothing, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasClientPrice)
        ' The edit button column differs from the add column only in caption, name, width 108 and
        ' the swapped booleans True, False. Both columns point at the same HasClientPrice column.
        Grid_Columns.EditClientPriceButton = New GridColumn("GRID_EDITCLIENTPRICEBUTTON", ColumnType.Button, "Edit Prices >>", 108, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing, "Client Prices", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasClientPrice)

        ' The RuleColumn pairing is crossed. The price column is tied to IsNotCostPlus and the
        ' markup column to IsCostPlus. Swapping the two lines would attach each editable value to
        ' the opposite flag. Both targets were built earlier in the constructor.
        Grid_Columns.ClientPrice.RuleColumn = Grid_Columns.IsNotCostPlus
        Grid_Columns.MarkupPercent.RuleColumn = Grid_Columns.IsCostPlus

        ' The grid receives the Grid_Columns type rather than a list of columns. Whatever it reads
        ' comes from the Shared properties assigned above. The CLIENTPRICEID constant is passed
        ' alongside, and the grid carries Write permission and the Client Prices group.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEID, PermissionType.Write, False, False, True, False, False, False, "Client Prices", False, Nothing, Nothing, Nothing, False, False)
        ' The tab list holds only GridTab, and "Grid" repeats the Name given to that tab. The two
        ' strings must change together.
        Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
        ' Called after the strip exists and after the configuration was stored, so _cfg is already
        ' set when it is passed in.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' This structure is used only as a holder for Shared GridColumn properties and has no instance
    ''' members. Every Fields constructor overwrites these same properties, so building a second
    ''' Fields replaces the column objects that the first one assigned.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property AssetModelID As GridColumn
        Public Shared Property AssetTypeID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientPriceID As GridColumn
        Public Shared Property ClientPriceItemID As GridColumn
        Public Shared Property FromDate As GridColumn
        Public Shared Property HasClientPrice As GridColumn
        Public Shared Property HasClientPriceItem As GridColumn
        Public Shared Property HasNoClientPriceItem As GridColumn
        Public Shared Property HazardGroupID As GridColumn
        Public Shared Property InvoiceLineTypeID As GridColumn
        Public Shared Property IsCostPlus As GridColumn
        Public Shared Property IsNotCostPlus As GridColumn
        Public Shared Property SmartMeterGroupID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property InvoiceLineTypeName As GridColumn
        Public Shared Property PreSeparator132153 As GridColumn
        Public Shared Property ClientPriceRef As GridColumn
        Public Shared Property PostSeparator132153 As GridColumn
        Public Shared Property AssetTypeName As GridColumn
        Public Shared Property SmartMeterGroupName As GridColumn
        Public Shared Property HazardGroupName As GridColumn
        Public Shared Property AssetModelName As GridColumn
        Public Shared Property PostSeparator131889 As GridColumn
        Public Shared Property ClientPrice As GridColumn
        Public Shared Property MarkupPercent As GridColumn
        Public Shared Property InvoicePriceBasisName As GridColumn
        Public Shared Property CurrentFromDate As GridColumn
        Public Shared Property PreSeparator131887 As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        ''' <summary>
        ''' This column object is separate from the toolbar button property of the same name on
        ''' Fields. The constructor sets it with a reference to HasClientPrice.
        ''' </summary>
        Public Shared Property AddClientPriceButton As GridColumn
        Public Shared Property EditClientPriceButton As GridColumn
    End Structure

End Class
End Namespace

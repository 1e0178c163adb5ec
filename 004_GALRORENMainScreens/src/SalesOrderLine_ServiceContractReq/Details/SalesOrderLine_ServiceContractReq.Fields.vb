' Builds every control for the service contract request details screen: header labels, a
' collapsible filter panel, a service contract picker, a one-tab strip and a selectable grid. The
' constructor does all the work in a set order. Controls come first, then every shared column on
' Grid_Columns, then the Grid, which is handed that structure's type, and last the TabStrip that
' holds the grid tab. Consignment client and asset type are the two required filters, and a
' DorvoRo app-instance check changes how return reasons are shown. The public properties expose
' the finished controls to the rest of the screen.
Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Constants

Namespace SalesOrderLine_ServiceContractReq.Details

    ''' <summary>
    ''' Holds the controls and grid definition for one instance of the screen. It implements the
    ''' library's IFields contract, so the screen can find its header, filter, tab and grid controls
    ''' by the property names declared here.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields


#Region " Constructors "

        ''' <summary>
        ''' Creates and configures every control in a single pass. Order matters in two places: the
        ''' Grid_Columns entries are all assigned before the Grid is built from that type, and the
        ''' GridTab exists before the TabStrip is built around it. The configuration is kept so that
        ''' it can be passed to the tab strip's key handlers at the end.
        ''' </summary>
        Sub New(ByVal configuration As Configuration)
            ' Stored before anything else. Being ReadOnly, it can only be set here. Its one use in
            ' this class is the UseCustomKeyHandlers call at the end of the constructor.
            _cfg = configuration

            ' Names such as _HeaderPanelTitleLabel are the implicit backing fields that Visual
            ' Basic creates for the auto-implemented properties declared below. Writing them here
            ' sets HeaderPanelTitleLabel and the other properties without going through their
            ' setters. The subtitle label gets no caption here.
            _HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Service Contract Req Details"}
            _HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
            ' The caption is built once, when the object is constructed, from the current user's
            ' display name and role. A user or role change after that does not update this label.
            _HeaderPanelUserInfoLabel = New Label With {.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}", .AutoSize = False, .Font = StyleHelper.GetFont(8.25!), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' There are two "Filters" labels with the same caption and font. The second is drawn
            ' vertically, which suits a narrow strip when the filter panel is collapsed, while the
            ' first is the horizontal heading for the expanded state.
            _FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
            _FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            ' The "<<" and ">>" buttons make a pair for the two panel states. Both are 29 high,
            ' like the Filter, Clear, Save and Cancel buttons, while the grid-level assign button
            ' and the filter inputs use 23.
            _FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            _FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersands mark access keys. Filter takes F, and Clear uses "l" instead of C,
            ' which leaves C free for the Cancel button on the grid tab.
            _FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            _FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption in a bold 8-point font. Its name suggests other code
            ' fills it with filter validation text, but nothing in this class sets it.
            _Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0!, True), .ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}

            _FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' This is the only tab on the screen. Its name "Grid" is the same string later passed
            ' to the TabStrip. Its security group, "Service Contract Req", is the one shared by
            ' the save button, the assign button, the service contract picker and most visible
            ' grid columns.
            _GridTab = New Tab With {.Name = "Grid", .Caption = "Main Details"}
            _GridTab.ControlPermissions.SecurityGroup = "Service Contract Req"

            ' Cancel has no security group and is not marked as a data action, unlike Save. Both
            ' buttons set DefaultTabStop to False.
            _GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save is flagged IsDataAction and placed in the "Service Contract Req" security
            ' group, so the permission rules for that group govern it. Save has no Name here,
            ' while Cancel is named "CancelButton".
            _GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            _GridSaveButton.ControlPermissions.SecurityGroup = "Service Contract Req"

            ' Flagged IsDataAction and secured by the same group as Save. At height 23 it is the
            ' one button on the screen sized to match the filter inputs instead of the 29-high
            ' buttons.
            _Grid_ServiceContractAssignButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Assign Service Contract to All", .Name = "ServiceContractAssign", .Height = 23, .IsDataAction = True}
            _Grid_ServiceContractAssignButton.ControlPermissions.SecurityGroup = "Service Contract Req"

            ' One of the two required filters, together with asset type. IsRequired is set to
            ' True, and its label caption ends in " *" to show this to the user.
            _ConsignmentClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            _ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _ConsignmentClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Consignment Client: *"}
            _ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' This is the second required filter. Like the consignment client combo, it gets
            ' IsRequired set to True and a label caption that ends in " *".
            _AssetTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            _AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _AssetTypeIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Asset Type: *"}
            _AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' Optional filter. On the DorvoRo instance it is limited further by the check below,
            ' which sets a read-only permission at app-instance level.
            _ReturnReasonIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ReturnReasonIDFilterComboBox", .IsFilter = True, .Height = 23}
            _ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            ' Two settings depend on the same DorvoRo app-instance check: here the return reason
            ' filter becomes read-only, and the Return Reason column is hidden further down. If
            ' the rule changes, both need to change together.
            If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.DorvoRo Then _ReturnReasonIDFilterComboBox.ControlPermissions.AppInstancePermissionType = Security.PermissionType.ReadOnly
            _ReturnReasonIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Return Reason:"}
            _ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _AssetModelIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            _AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _AssetModelIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Model:"}
            _AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _ManufacturerIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
            _ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _ManufacturerIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Manufacturer:"}
            _ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' The From and To year combos make a range pair. Each has its own control and label,
            ' and they match the ManufactureYearFrom and ManufactureYearTo hidden grid columns.
            _ManufactureYearFromFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ManufactureYearFromFilterComboBox", .IsFilter = True, .Height = 23}
            _ManufactureYearFromFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _ManufactureYearFromFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Year of Manufacture From:"}
            _ManufactureYearFromFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _ManufactureYearToFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ManufactureYearToFilterComboBox", .IsFilter = True, .Height = 23}
            _ManufactureYearToFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _ManufactureYearToFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Year of Manufacture To:"}
            _ManufactureYearToFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' Badge and label client filters match the BadgeClientID and LabelClientID hidden grid
            ' columns. They are optional.
            _BadgeClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "BadgeClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            _BadgeClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _BadgeClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Badge:"}
            _BadgeClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _LabelClientIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LabelClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            _LabelClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _LabelClientIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Label:"}
            _LabelClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' Serial number and stock cage reference are free-text filters that use
            ' NonMaskedTextBox, so no input mask is applied. Every other filter picks from a combo
            ' or a date picker.
            _AssetSerialNoFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            _AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _AssetSerialNoFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Serial No:"}
            _AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _StockCageStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockCageStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            _StockCageStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _StockCageStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Stock Cage Ref:"}
            _StockCageStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            ' The From and To pickers make a date range pair with the same format and limits. Both
            ' limits start with "01/01", so the day and month read the same whether a culture puts
            ' the day or the month first.
            _CheckedInDateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "CheckedInDateFromFilterDatePicker", .IsFilter = True, .FormatString = "dd/MM/yyyy", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
            _CheckedInDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _CheckedInDateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Checked In Date From:"}
            _CheckedInDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _CheckedInDateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "CheckedInDateToFilterDatePicker", .IsFilter = True, .FormatString = "dd/MM/yyyy", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050"}
            _CheckedInDateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            _CheckedInDateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White, .Caption = "Checked In Date To:"}
            _CheckedInDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity

            _ServiceContractIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ServiceContractIDComboBox", .Height = 23}
            _ServiceContractIDComboBox.ControlPermissions.SecurityGroup = "Service Contract Req"
            _ServiceContractIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.NoSecurity
            ' The label gets no white fore colour and no IsFilterLabel flag, unlike the filter
            ' labels. This sets it apart from the filter panel's styling.
            _ServiceContractIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Service Contract:"}
            _ServiceContractIDComboBox_Label.ControlPermissions.SecurityGroup = "Service Contract Req"

            ' These six columns use fixed "COLUMN_" names instead of data field names, and each is
            ' NotVisible. They hold per-row state flags and error details that the grid keeps
            ' alongside the data.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only bookkeeping column that gets a value in the fourth argument and is
            ' pinned Left, yet it is still NotVisible, like the other five.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These hidden columns take their names from the field constants of
            ' SalesOrderLine_IsCheckedInServiceContractReq, so a renamed data field only has to
            ' change in that one place. Most of them match a filter control above.
            Grid_Columns.AssetModelID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETMODELID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetTypeID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BadgeClientID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.BADGECLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.LABELCLIENTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.MANUFACTURERID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufactureYearFrom = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.MANUFACTUREYEARFROM, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufactureYearTo = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.MANUFACTUREYEARTO, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ReturnReasonID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.RETURNREASONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' SalesOrderLineID is also the key field name passed to the Grid constructor below, so
            ' this hidden column holds the row identity.
            Grid_Columns.SalesOrderLineID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the one hidden text column. It matches the stock cage text filter, while the
            ' visible column below shows the related StockLayerStockLocationFullName.
            Grid_Columns.StockCageStockLocationName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.NotVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' This starts the visible columns. Each is ReadOnly, carries the "Service Contract
            ' Req" security group, and has a caption, so users can see but not edit the data.
            Grid_Columns.AssetSerialNo = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header over two lines, so "Stock Cage Ref & Layer" shows as "Stock
            ' Cage" over "Ref & Layer". The other two-part captions below work the same way.
            Grid_Columns.StockLayerStockLocationFullName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetMatchTypeName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AssetStatusName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ConsignmentClientName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This integer column uses "################0", which keeps the last digit, so 0 shows
            ' as "0" and not blank. It also uses the standard "d0" integer format.
            Grid_Columns.SalesOrderNo = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.SALESORDERNO, ColumnType.Integer, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The column is declared as Text but is given "dd MMM yyyy" format strings and centred
            ' alignment. That shows a date such as 5 March 2024 as "05 Mar 2024", where the filter
            ' pickers use "dd/MM/yyyy".
            Grid_Columns.CheckedInDate = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.CHECKEDINDATE, ColumnType.Text, "Checked In" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.AssetTypeName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ReturnReasonName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.RETURNREASONNAME, ColumnType.Text, "Return" & vbCrLf & "Reason", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This applies the DorvoRo rule that goes with the read-only return reason filter
            ' above. It must run after ReturnReasonName is created, because before that the
            ' property is Nothing.
            If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.DorvoRo Then Grid_Columns.ReturnReasonName.ControlPermissions.AppInstancePermissionType = Security.PermissionType.NotVisible
            Grid_Columns.AssetModelName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ManufacturerName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The year is the only visible column aligned MiddleRight. It uses the same integer
            ' format pair as SalesOrderNo.
            Grid_Columns.ManufactureYear = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.MANUFACTUREYEAR, ColumnType.Integer, "Year of" & vbCrLf & "Manufacture", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            Grid_Columns.BadgeClientName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LabelClientName = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' A Separator column pinned Right, placed just before the selection column, which is
            ' also pinned Right. It keeps the checkbox column apart from the scrolling data
            ' columns.
            Grid_Columns.PreSeparator121116 = New GridColumn("PreSeparator121116", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Grid_Columns.IsSelected = New GridColumn(Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.ISSELECTED, ColumnType.Boolean, "Select?", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.NoSecurity, False, False, False, False, Nothing, Nothing, Nothing, "Service Contract Req", Nothing, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the Grid_Columns type, not a list of columns, so every shared
            ' column property must be assigned above before this line runs. SalesOrderLineID is
            ' passed as the key field, and the grid uses the same security group as the tab.
            _Grid = New Grid("Grid", GetType(Grid_Columns), Silos.SalesOrderLine_IsCheckedInServiceContractReq.Fields.SALESORDERLINEID, Security.PermissionType.NoSecurity, False, False, True, False, False, False, "Service Contract Req", False, Nothing, Nothing, Nothing, False, False)
            ' The strip holds only GridTab, and GridTab's own name is passed as the second
            ' argument. Renaming the tab therefore stays consistent without touching this line.
            _Tabs = New TabStrip(New List(Of Tab) From {_GridTab}, _GridTab.Name)
            ' This is the only use of the stored configuration. It runs after the strip is built,
            ' because the handlers are installed on the finished TabStrip.
            _Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

#Region "Fields"
        ''' <summary>
        ''' Set once by the constructor and never replaced, so the key handlers and this class
        ''' always share the same configuration object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' These auto-implemented properties are filled through their underscore backing fields in
        ''' the constructor. Code that sets them from outside replaces the control instance the
        ''' screen reads.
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
        ''' This is the only property whose initial value is set at its declaration and not in the
        ''' constructor. The value is a fixed screen identifier that nothing in this class changes.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5432

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button

        ''' <summary>
        ''' This is the grid-level assign button, separate from Save and Cancel. The constructor
        ''' marks it as a data action and puts it in the "Service Contract Req" security group.
        ''' </summary>
        Public Property Grid_ServiceContractAssignButton As Button


        Public Property ConsignmentClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ConsignmentClientIDFilterComboBox_Label As Label

        Public Property AssetTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label

        Public Property ReturnReasonIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ReturnReasonIDFilterComboBox_Label As Label

        Public Property AssetModelIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label

        Public Property ManufacturerIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ManufacturerIDFilterComboBox_Label As Label

        Public Property ManufactureYearFromFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ManufactureYearFromFilterComboBox_Label As Label

        Public Property ManufactureYearToFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ManufactureYearToFilterComboBox_Label As Label

        Public Property BadgeClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property BadgeClientIDFilterComboBox_Label As Label

        Public Property LabelClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property LabelClientIDFilterComboBox_Label As Label

        Public Property AssetSerialNoFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label

        Public Property StockCageStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockCageStockLocationNameFilterTextBox_Label As Label

        Public Property CheckedInDateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property CheckedInDateFromFilterDatePicker_Label As Label

        Public Property CheckedInDateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Public Property CheckedInDateToFilterDatePicker_Label As Label

        ''' <summary>
        ''' These two values start as Nothing, and nothing in this class assigns them. Their names
        ''' match the two required filters, consignment client and asset type.
        ''' </summary>
        Public Property AssetTypeID As Integer? = Nothing
        Public Property ConsignmentClientID As Integer? = Nothing

        ''' <summary>
        ''' The service contract picker and its label are exposed here, apart from the filter
        ''' controls, because the constructor does not flag them as filters.
        ''' </summary>
        Public Property ServiceContractIDComboBox_Label As Label
        Public Property ServiceContractIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' This is the grid built last in the constructor. It is defined by the Grid_Columns
        ''' structure and keyed on SalesOrderLineID.
        ''' </summary>
        Public Property Grid As Grid

#End Region

#Region "Grid_Columns"
        ''' <summary>
        ''' Every member is a Shared property, so the columns belong to the type and not to any
        ''' Fields instance. Each time a Fields object is constructed it replaces all of them, so
        ''' every instance sees the set built most recently.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These are the six hidden bookkeeping columns with fixed "COLUMN_" names.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' These are the hidden data columns, mostly IDs that match the filter controls.
            ''' </summary>
            Public Shared Property AssetModelID As GridColumn
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property BadgeClientID As GridColumn
            Public Shared Property ConsignmentClientID As GridColumn
            Public Shared Property LabelClientID As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property ManufacturerID As GridColumn
            Public Shared Property ManufactureYearFrom As GridColumn
            Public Shared Property ManufactureYearTo As GridColumn
            Public Shared Property ReturnReasonID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property StockCageStockLocationName As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' These are the visible read-only data columns, in the order the constructor builds
            ''' them.
            ''' </summary>
            Public Shared Property AssetSerialNo As GridColumn
            Public Shared Property StockLayerStockLocationFullName As GridColumn
            Public Shared Property AssetMatchTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property CheckedInDate As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ManufacturerName As GridColumn
            Public Shared Property ManufactureYear As GridColumn
            Public Shared Property BadgeClientName As GridColumn
            Public Shared Property LabelClientName As GridColumn

            ''' <summary>
            ''' The separator and the selection checkbox, both pinned to the right.
            ''' </summary>
            Public Shared Property PreSeparator121116 As GridColumn
            Public Shared Property IsSelected As GridColumn

        End Structure
#End Region

    End Class

End Namespace

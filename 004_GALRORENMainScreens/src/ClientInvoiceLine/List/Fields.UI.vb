Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL

Namespace ClientInvoiceLine.List
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Builds every control, column, grid and the tab strip for the invoice line list. Steps
        ''' depend on each other: _cfg is needed at the end, the flag columns must exist before the
        ''' menu items that take them, and each grid's columns must be assigned before the grid is
        ''' built.
        ''' </summary>
        Public Sub New(configuration As Base.Configuration)
            ' Stored first because Tabs.UseCustomKeyHandlers at the end of this constructor reads
            ' it. Moving that call above this line would pass Nothing.
            _cfg = configuration

            'CREATE CONTROLS HERE
            HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Invoiceable Activity Breakdown"
            }
            ' Gets a 12-point font and yellow text but no caption here, unlike the title label
            ' above it, whose caption is fixed at creation.
            HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
                .Font = WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }
            ' The caption is built once, here, from the current user. A later change of user does
            ' not update it. CurrentUser must not be Nothing at this point, or reading DisplayName
            ' throws.
            HeaderPanelUserInfoLabel = New WinForms.Controls.Labels.Label() With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = WinForms.Helpers.StyleHelper.GetFont(8.25),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }
            ' The expanded and collapsed filter labels carry the same "Filters" caption, font and
            ' colour. The collapsed one differs only in its vertical text orientation.
            FilterPanelExpandedFilterLabel = New WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = WinForms.Helpers.StyleHelper.GetFont(14), .TextOrientation = Orientation.Vertical, .ForeColor = Color.White}
            ' Collapse shows "<<" and Expand shows ">>". Both are 29 pixels high, the same as
            ' Filter, Clear and the export button, while the filter inputs below use 23.
            FilterPanelCollapseButton = New WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
            ' The & puts the access key on the next letter. The letters on this screen are F here,
            ' L on Clear and A on the export button, so pick a new letter when adding a captioned
            ' button.
            FilterPanelFilterButton = New WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption, so the label shows nothing until a message is set.
            Filter_ValidationLabel = New WinForms.Controls.Labels.Label() With {.Caption = "", .Font = WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' These three labels take PermissionType.None, as most filter controls below do. Only
            ' the two selector text boxes and their labels are given Read.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            'Create tabs
            GridTab = New WinForms.Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Invoiceable Activity Breakdown"}
            ' Security group names are plain strings repeated throughout this file. "Client
            ' Invoices" appears on the tab, the export button, both grids and almost every column,
            ' so renaming a group means changing every literal.
            GridTab.ControlPermissions.SecurityGroup = "Client Invoices"


            ' This is the only button here that sets IsDataAction, and it sets it to False. Its
            ' Name drops the "Button" suffix that the field name carries.
            ExportClientInvoiceLineButton = New WinForms.Controls.Buttons.Button() With {.Caption = "Export Bre&akdown to Excel", .Name = "ExportClientInvoiceLine", .Height = 29, .IsDataAction = False}
            ExportClientInvoiceLineButton.ControlPermissions.SecurityGroup = "Client Invoices"

            ' Each filter follows one pattern: an input with IsFilter, Height 23 and a Name equal
            ' to its field name, then a label with IsFilterLabel and white text. Both controls of
            ' the pair get their own DesignPermissionType, so a permission change has to be made
            ' on each. Renaming a field without its Name string leaves the two apart.
            ClientIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ClientIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ClientInvoiceIDFilterSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientInvoiceIDFilterSelector", .IsFilter = True, .Height = 23}
            ' The selector text box and its label get PermissionType.Read, where the combo box
            ' filters get None. The consignment order selector further down repeats this pairing.
            ClientInvoiceIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
            ClientInvoiceIDFilterSelector_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Invoice:"}
            ClientInvoiceIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
            ' The ">>" button beside the selector gets no Name, Height or permission setting of
            ' its own, unlike the text box it sits with.
            ClientInvoiceIDFilterSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>"}

            InvoiceLineTypeIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "InvoiceLineTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            InvoiceLineTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            InvoiceLineTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Line Type:"}
            InvoiceLineTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' CDate parses using the current culture. "01/01/1900" and "01/01/2050" read the same
            ' as dd/MM or MM/dd only because day and month are equal. A bound with a different day
            ' and month could land on the wrong date under another culture.
            ProcessedDateFilterDatePicker = New WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "ProcessedDateFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
            ' The picker shows dates as dd/MM/yyyy, while the grid's Processed Date column shows
            ' dd MMM yyyy. The same day therefore appears in two formats on this screen, and
            ' changing one format leaves the other as it is.
            ProcessedDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ProcessedDateFilterDatePicker_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Processed Date:"}
            ProcessedDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            HazardousBatteryConsignmentClientIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HazardousBatteryConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
            HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HazardousBatteryConsignmentClientIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazardous Battery Consignment Client:"}
            HazardousBatteryConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The asset type, model, smart meter group and hazard group filters each have a hidden
            ' ID column and a visible name column with the same stem, in both grids.
            AssetTypeIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetTypeIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
            AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetModelIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
            AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetModelIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
            AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            SmartMeterGroupIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SmartMeterGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            SmartMeterGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            SmartMeterGroupIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Smart Meter Group:"}
            SmartMeterGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HazardGroupIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HazardGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            HazardGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HazardGroupIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Hazard Group:"}
            HazardGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The Client Price Def filter matches the hidden CLIENTPRICEID column. That field is
            ' also the key field of the export grid.
            ClientPriceIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientPriceIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientPriceIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ClientPriceIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Price Def:"}
            ClientPriceIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ' Has Client Price and No Client Price are two separate boxes over two separate
            ' Boolean fields (HASCLIENTPRICE and HASNOCLIENTPRICE). They are not one tri-state
            ' control.
            HasClientPriceFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasClientPriceFilterCheckBox", .IsFilter = True, .Height = 23}
            ' Each check box is 23 high like the text inputs and has its own label. No checked
            ' state is set here.
            HasClientPriceFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HasClientPriceFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Has Client Price?:"}
            HasClientPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HasNoClientPriceFilterCheckBox = New WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "HasNoClientPriceFilterCheckBox", .IsFilter = True, .Height = 23}
            HasNoClientPriceFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            HasNoClientPriceFilterCheckBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "No Client Price?:"}
            HasNoClientPriceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' Serial No is free text in a NonMaskedTextBox, with no mask or length limit set here,
            ' unlike the numeric filters further down.
            AssetSerialNoFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
            AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            AssetSerialNoFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
            AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ' The service contract filter matches the hidden SERVICECONTRACTID column. The grid
            ' shows the contract name under "Service Contract" and the service item name under
            ' "Service Step".
            ServiceContractIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
            ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ServiceContractIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
            ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ' Repeats the client invoice selector: a text box and label with Read permission, then
            ' a ">>" button with no further settings.
            SalesOrderIDFilterSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
            SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
            SalesOrderIDFilterSelector_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
            SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
            SalesOrderIDFilterSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>"}

            ClientInvoiceGroupIDFilterComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientInvoiceGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ClientInvoiceGroupIDFilterComboBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Invoice Group:"}
            ClientInvoiceGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The numeric filters accept 0 up to 2,000,000,000, which stays below Integer.MaxValue
            ' (2,147,483,647). Negative numbers cannot be entered. The same range is used for the
            ' dispatch load and certificate filters below.
            DispatchOrderNoFilterTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "DispatchOrderNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000}
            DispatchOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            DispatchOrderNoFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Order No:"}
            DispatchOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            ' The load and certificate filters use the same "d0" format as the order filter. It
            ' prints digits with no group separators, so 1234 appears as "1234".
            DispatchLoadNoFilterTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "DispatchLoadNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000}
            DispatchLoadNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            DispatchLoadNoFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Dispatch Load No:"}
            DispatchLoadNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            CertificateNoFilterTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "CertificateNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000}
            CertificateNoFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            CertificateNoFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Destruction Certificate No:"}
            CertificateNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None


            ' Stock location is searched as free text, like the serial number, while most other
            ' filters are combo boxes over ID fields.
            StockLocationNameFilterTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
            StockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            StockLocationNameFilterTextBox_Label = New WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Ref:"}
            StockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' The assignments go through the type name Grid_Columns, which GetType later passes to
            ' the grid, so these slots are Shared. Building a second Fields replaces the column
            ' objects for every instance. The six bookkeeping columns are named by literal strings
            ' rather than a Silos field constant, and all are Text_Plain.
            Grid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text_Plain)
            Grid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text_Plain)
            Grid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text_Plain)
            Grid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text_Plain)
            ' The only bookkeeping column given a width (21) and pinned left.
            Grid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text_Plain, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text_Plain)

            ' These columns get only a field and a type. They have no caption or security group,
            ' unlike the captioned columns from ClientName on. They exist so the rows carry the
            ' IDs and flags that the links and filters refer to.
            Grid_Columns.AssetID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETID, ColumnType.Numeric_Int)
            ' AssetID, ClientInvoiceLineID, DestructionCertificateID and DispatchLoadID appear
            ' only in this grid. The export grid has no slot for them.
            Grid_Columns.AssetModelID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETMODELID, ColumnType.Numeric_Int)
            Grid_Columns.AssetTypeID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETTYPEID, ColumnType.Numeric_Int)
            Grid_Columns.ClientID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTID, ColumnType.Numeric_Int)

            Grid_Columns.ClientInvoiceGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTINVOICEGROUPID, ColumnType.Numeric_Int)
            Grid_Columns.ClientInvoiceID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTINVOICEID, ColumnType.Numeric_Int)
            ' CLIENTINVOICELINEID is also the key field passed to the Grid constructor once all
            ' columns are set.
            Grid_Columns.ClientInvoiceLineID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTINVOICELINEID, ColumnType.Numeric_Int)
            Grid_Columns.ClientPriceID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTPRICEID, ColumnType.Numeric_Int)
            Grid_Columns.DestructionCertificateID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.DESTRUCTIONCERTIFICATEID, ColumnType.Numeric_Int)
            Grid_Columns.DispatchLoadID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.DISPATCHLOADID, ColumnType.Numeric_Int)

            ' HasClientInvoiceID is the flag column passed to the Related Invoice menu item. The
            ' Is* flags below go to the other six items.
            Grid_Columns.HasClientInvoiceID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HASCLIENTINVOICEID, ColumnType.Boolean_Value)
            ' Of the nine Boolean columns in this grid, HasClientPrice and HasNoClientPrice are
            ' the two not passed to any menu item.
            Grid_Columns.HasClientPrice = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HASCLIENTPRICE, ColumnType.Boolean_Value)
            Grid_Columns.HasNoClientPrice = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HASNOCLIENTPRICE, ColumnType.Boolean_Value)
            Grid_Columns.HazardGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HAZARDGROUPID, ColumnType.Numeric_Int)
            Grid_Columns.HazardousBatteryConsignmentClientID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID, ColumnType.Numeric_Int)
            Grid_Columns.InvoiceLineTypeID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.INVOICELINETYPEID, ColumnType.Numeric_Int)
            Grid_Columns.IsAllResortAndPalletisation = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISALLRESORTANDPALLETISATION, ColumnType.Boolean_Value)
            Grid_Columns.IsAssetActivity = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISASSETACTIVITY, ColumnType.Boolean_Value)
            Grid_Columns.IsAssetStorage = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISASSETSTORAGE, ColumnType.Boolean_Value)
            Grid_Columns.IsTonneDestroyed = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISTONNEDESTROYED, ColumnType.Boolean_Value)
            Grid_Columns.IsTransportInboundCostPlusBasis = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISTRANSPORTINBOUNDCOSTPLUSBASIS, ColumnType.Boolean_Value)
            Grid_Columns.IsTransportOutboundCostPlusBasis = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ISTRANSPORTOUTBOUNDCOSTPLUSBASIS, ColumnType.Boolean_Value)


            Grid_Columns.SalesOrderID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SALESORDERID, ColumnType.Numeric_Int)
            Grid_Columns.ServiceContractID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SERVICECONTRACTID, ColumnType.Numeric_Int)
            Grid_Columns.SmartMeterGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SMARTMETERGROUPID, ColumnType.Numeric_Int)
            Grid_Columns.TrafficLightID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.TRAFFICLIGHTID, ColumnType.Numeric_Int)
            ' Text columns leave the width argument Nothing and pass a number in the eleventh
            ' position (50 here). The numeric and date columns do the reverse: they give a width
            ' of 60, 90 or 140 and pass Nothing there.
            Grid_Columns.ClientName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTNAME, ColumnType.Text_Plain, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' At 100, Invoice Line Type has the largest eleventh-argument number of the text
            ' columns in either grid.
            Grid_Columns.InvoiceLineTypeName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.INVOICELINETYPENAME, ColumnType.Text_Plain, "Invoice Line Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "Client Invoices")
            Grid_Columns.ClientPriceRef = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTPRICEREF, ColumnType.Text_Plain, "Client Price Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 60, Nothing, Nothing, "Client Invoices")
            ' Statement Ref (INVOICEREF) exists in this grid only. The export grid has no
            ' InvoiceRef column.
            Grid_Columns.InvoiceRef = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.INVOICEREF, ColumnType.Text_Plain, "Statement Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ' Date fields are declared as Text_Plain but still take the "dd MMM yyyy" format
            ' strings. The same pattern is used for FromDate, ToDate, the composite dates and
            ' ProcessedDateTime.
            Grid_Columns.ProcessedDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.PROCESSEDDATE, ColumnType.Text_Plain, "Processed Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ' vbCrLf splits the header over two lines. Headers built this way also appear for the
            ' order, load, certificate and storage columns.
            Grid_Columns.HazardousBatteryConsignmentClientName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.Text_Plain, "Hazardous Battery" & vbCrLf & "ConsignmentClient", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' The two format strings give different text for the same value. For 1234.5,
            ' "#####,###,###,###,##0.###" gives "1,234.5" while "g3" gives "1.23E+03". The column
            ' is also summed.
            Grid_Columns.ItemQty = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ITEMQTY, ColumnType.Numeric_Int, "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", , , Drawing.ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' Separator columns take a literal name equal to their field name and have no data
            ' field. The numeric suffix only keeps each name distinct within the column type.
            Grid_Columns.PreSeparator132087 = New WinForms.Controls.Grids.GridColumn("PreSeparator132087", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ' Asset type, model, smart meter group and hazard group sit between two separators,
            ' PreSeparator132087 before and PostSeparator132083 after, which makes them one block
            ' of asset columns. The export grid brackets the same four the same way.
            Grid_Columns.AssetTypeName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETTYPENAME, ColumnType.Text_Plain, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            Grid_Columns.AssetModelName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETMODELNAME, ColumnType.Text_Plain, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            Grid_Columns.SmartMeterGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SMARTMETERGROUPNAME, ColumnType.Text_Plain, "Smart Meter Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 15, Nothing, Nothing, "Client Invoices")
            Grid_Columns.HazardGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.HAZARDGROUPNAME, ColumnType.Text_Plain, "Hazard Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            Grid_Columns.PostSeparator132083 = New WinForms.Controls.Grids.GridColumn("PostSeparator132083", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ' Serial No through Failure Code are text columns with eleventh-argument numbers of 25
            ' or 50. The export grid gives the same columns the same numbers.
            Grid_Columns.AssetSerialNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.ASSETSERIALNO, ColumnType.Text_Plain, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            Grid_Columns.ServiceContractName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SERVICECONTRACTNAME, ColumnType.Text_Plain, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            Grid_Columns.ServiceItemName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SERVICEITEMNAME, ColumnType.Text_Plain, "Service Step", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            Grid_Columns.FailureCode = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.FAILURECODE, ColumnType.Text_Plain, "Failure Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' "################0" always prints at least one digit, so 0 shows as "0" and 42 as
            ' "42", with no grouping.
            Grid_Columns.SalesOrderNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.SALESORDERNO, ColumnType.Numeric_Int, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            Grid_Columns.ClientInvoiceGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTINVOICEGROUPNAME, ColumnType.Text_Plain, "Invoice" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ' The order, load and certificate number columns are each 60 wide, right-aligned, and
            ' use the same two format strings as Consignment Order No. For integers both strings
            ' print plain digits, so 1234 shows as "1234" either way.
            Grid_Columns.DispatchOrderNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.DISPATCHORDERNO, ColumnType.Numeric_Int, "Dispatch" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            Grid_Columns.DispatchLoadNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.DISPATCHLOADNO, ColumnType.Numeric_Int, "Dispatch" & vbCrLf & "Load No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ' At 5, Stocktake Ref has the smallest eleventh-argument number in both grids.
            Grid_Columns.StocktakeRef = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.STOCKTAKEREF, ColumnType.Text_Plain, "Stocktake Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 5, Nothing, Nothing, "Client Invoices")
            Grid_Columns.CertificateNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CERTIFICATENO, ColumnType.Numeric_Int, "Destruction" & vbCrLf & "Certificate No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ' This separator starts the storage block: the period from and to, the composite
            ' stored-from and stored-to dates, the day count and the last pallet name.
            Grid_Columns.PreSeparator132319 = New WinForms.Controls.Grids.GridColumn("PreSeparator132319", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ' The storage dates are 90 wide and centred. "dd MMM yyyy" has no time fields, so any
            ' time part of the value is not shown.
            Grid_Columns.FromDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.FROMDATE, ColumnType.Text_Plain, "Storage" & vbCrLf & "Period From", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            Grid_Columns.ToDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.TODATE, ColumnType.Text_Plain, "Storage" & vbCrLf & "Period To", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            Grid_Columns.CompositeStartDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.COMPOSITESTARTDATE, ColumnType.Text_Plain, "Stored From", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            Grid_Columns.CompositeEndDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.COMPOSITEENDDATE, ColumnType.Text_Plain, "Stored To", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ' "n0" adds group separators and no decimals, so 1234 shows as "1,234" in a culture
            ' that groups with commas.
            Grid_Columns.NoOfDays = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.NOOFDAYS, ColumnType.Numeric_Int, "Storage" & vbCrLf & "No of Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            ' Last Pallet shows STOCKLOCATIONNAME, the same field the "Stock Item Ref:" filter
            ' searches, so the filter and the column name that field differently.
            Grid_Columns.StockLocationName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.STOCKLOCATIONNAME, ColumnType.Text_Plain, "Last Pallet", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Client Invoices")
            Grid_Columns.PreSeparator132076 = New WinForms.Controls.Grids.GridColumn("PreSeparator132076", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ' HH is the 24-hour clock, so a time of 2:05 PM shows as 14:05 with no AM/PM marker.
            ' The column is 140 wide to fit the longer text.
            Grid_Columns.ProcessedDateTime = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.PROCESSEDDATETIME, ColumnType.Text_Plain, "Processed Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
            ' In the main grid this separator, Status and View Related are pinned right. In the
            ' export grid the matching columns are not pinned.
            Grid_Columns.PreSeparator136168 = New WinForms.Controls.Grids.GridColumn("PreSeparator136168", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ' Status is pinned right along with its separator and the View Related column. These
            ' three stay in place while the other columns scroll sideways.
            Grid_Columns.ClientInvoiceLineStatusName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.Text_Plain, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' Each link names its own security group ("Client Invoices", "Assets", "Destruction
            ' Certificates", "Consignment Order Details", "Dispatch"). Each also takes one
            ' Boolean_Value column of the row as its last argument. The pairing is fixed here:
            ' Consignment Order uses IsTransportInboundCostPlusBasis and Dispatch Load uses
            ' IsTransportOutboundCostPlusBasis.
            Dim gridDropdownMenuItem1 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITCLIENTINVOICEBUTTON", "Related Invoice >>", Nothing, "GridDropdownButton", "Client Invoices", False, False, , , Grid_Columns.HasClientInvoiceID)
            ' Each of the seven items passes "GridDropdownButton" as its fourth argument, the same
            ' name given to the dropdown column below. Renaming the column without changing these
            ' strings would leave the two apart.
            Dim gridDropdownMenuItem2 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITASSET_AUDITTRAILBUTTON", "Asset Audit Trail >>", Nothing, "GridDropdownButton", "Assets", True, False, , , Grid_Columns.IsAssetActivity)
            ' Asset Audit Trail is the only item that passes True in the sixth argument; the other
            ' six pass False. Its flag column is IsAssetActivity.
            Dim gridDropdownMenuItem3 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITASSET_ASSETSTORAGEBUTTON", "Asset Storage >>", Nothing, "GridDropdownButton", "Assets", False, False, , , Grid_Columns.IsAssetStorage)
            ' Asset Storage is tied to IsAssetStorage, and Asset Movements on the next line to
            ' IsAllResortAndPalletisation, so the three asset links each depend on a different
            ' flag.
            Dim gridDropdownMenuItem4 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITASSET_MOVEMENTBUTTON", "Asset Movements >>", Nothing, "GridDropdownButton", "Assets", False, False, , , Grid_Columns.IsAllResortAndPalletisation)
            ' The Destruction Certificate link is tied to IsTonneDestroyed and names its own
            ' security group.
            Dim gridDropdownMenuItem5 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITDESTRUCTIONCERTIFICATEBUTTON", "Destruction Certificate >>", Nothing, "GridDropdownButton", "Destruction Certificates", False, False, , , Grid_Columns.IsTonneDestroyed)
            Dim gridDropdownMenuItem6 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, , , Grid_Columns.IsTransportInboundCostPlusBasis)
            Dim gridDropdownMenuItem7 As WinForms.Controls.Grids.DropDownButtonMenuItem = New WinForms.Controls.Grids.DropDownButtonMenuItem("GRID_EDITDISPATCHLOADBUTTON", "Dispatch Load >>", Nothing, "GridDropdownButton", "Dispatch", False, False, , , Grid_Columns.IsTransportOutboundCostPlusBasis)
            ' The menu shows the items in the order of this list. The column's own group is
            ' "Universal Full Access", which is separate from the groups on the items.
            Grid_Columns.GridDropdownButton = New WinForms.Controls.Grids.GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", , , , , , , , New List(Of WinForms.Controls.Grids.DropDownButtonMenuItem) From {gridDropdownMenuItem1, gridDropdownMenuItem2, gridDropdownMenuItem3, gridDropdownMenuItem4, gridDropdownMenuItem5, gridDropdownMenuItem6, gridDropdownMenuItem7})
            ' Created after every Grid_Columns assignment above, because the grid is given only
            ' the type. Its key field is CLIENTINVOICELINEID.
            Grid = New WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Silos.ClientInvoiceLine.Fields.CLIENTINVOICELINEID, Security.PermissionType.None, , , True, , , , "Client Invoices")

            ' The six bookkeeping columns are built again for the export grid with the same names
            ' and settings, including the 21-pixel error button pinned left.
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_ISVALID = New WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", ColumnType.Text_Plain)
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_HASCHANGED = New WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.Text_Plain)
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_ISDELETED = New WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", ColumnType.Text_Plain)
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORFLAG = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.Text_Plain)
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORBUTTON = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text_Plain, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
            ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORTEXT = New WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.Text_Plain)

            ' The export grid has its own column type and reads its fields from
            ' Silos.ClientInvoiceLine_ExportList. It has no AssetID, ClientInvoiceLineID,
            ' DestructionCertificateID, DispatchLoadID, HasClientInvoiceID, Is* flag or dropdown
            ' column, so none of the View Related links apply to it.
            ClientInvoiceLine_ExportGrid_Columns.AssetModelID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ASSETMODELID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.AssetTypeID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ASSETTYPEID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.ClientID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.ClientInvoiceGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTINVOICEGROUPID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.ClientInvoiceID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTINVOICEID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.ClientPriceID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTPRICEID, ColumnType.Numeric_Int)

            ' HasClientPrice and HasNoClientPrice are the only Boolean columns this grid keeps.
            ClientInvoiceLine_ExportGrid_Columns.HasClientPrice = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HASCLIENTPRICE, ColumnType.Boolean_Value)
            ClientInvoiceLine_ExportGrid_Columns.HasNoClientPrice = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HASNOCLIENTPRICE, ColumnType.Boolean_Value)
            ClientInvoiceLine_ExportGrid_Columns.HazardGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HAZARDGROUPID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.HazardousBatteryConsignmentClientID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.InvoiceLineTypeID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.INVOICELINETYPEID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.SalesOrderID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SALESORDERID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.ServiceContractID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SERVICECONTRACTID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.SmartMeterGroupID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SMARTMETERGROUPID, ColumnType.Numeric_Int)
            ClientInvoiceLine_ExportGrid_Columns.TrafficLightID = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.TRAFFICLIGHTID, ColumnType.Numeric_Int)
            ' The visible columns follow the main grid's order from Client through Status, without
            ' Statement Ref and the View Related column. Keeping the order aligned is done by hand
            ' in each list.
            ClientInvoiceLine_ExportGrid_Columns.ClientName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTNAME, ColumnType.Text_Plain, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.InvoiceLineTypeName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.INVOICELINETYPENAME, ColumnType.Text_Plain, "Invoice Line Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 100, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.ClientPriceRef = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTPRICEREF, ColumnType.Text_Plain, "Client Price Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 60, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.ProcessedDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.PROCESSEDDATE, ColumnType.Text_Plain, "Processed Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ClientInvoiceLine_ExportGrid_Columns.HazardousBatteryConsignmentClientName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME, ColumnType.Text_Plain, "Hazardous Battery" & vbCrLf & "ConsignmentClient", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' Item Qty is summed in this grid too, with the same two format strings as the main
            ' grid.
            ClientInvoiceLine_ExportGrid_Columns.ItemQty = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ITEMQTY, ColumnType.Numeric_Int, "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", , , Drawing.ContentAlignment.MiddleRight, , , , "#####,###,###,###,##0.###", "g3")
            ' The separator names here use different numeric suffixes from the main grid's, so
            ' each grid has its own separator slots.
            ClientInvoiceLine_ExportGrid_Columns.PreSeparator136812 = New WinForms.Controls.Grids.GridColumn("PreSeparator136812", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceLine_ExportGrid_Columns.AssetTypeName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ASSETTYPENAME, ColumnType.Text_Plain, "Asset Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.AssetModelName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ASSETMODELNAME, ColumnType.Text_Plain, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.SmartMeterGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SMARTMETERGROUPNAME, ColumnType.Text_Plain, "Smart Meter Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 15, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.HazardGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.HAZARDGROUPNAME, ColumnType.Text_Plain, "Hazard Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.PostSeparator136834 = New WinForms.Controls.Grids.GridColumn("PostSeparator136834", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceLine_ExportGrid_Columns.AssetSerialNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.ASSETSERIALNO, ColumnType.Text_Plain, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.ServiceContractName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SERVICECONTRACTNAME, ColumnType.Text_Plain, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.ServiceItemName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SERVICEITEMNAME, ColumnType.Text_Plain, "Service Step", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.FailureCode = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.FAILURECODE, ColumnType.Text_Plain, "Failure Code", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.SalesOrderNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.SALESORDERNO, ColumnType.Numeric_Int, "Consignment" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ' Several headers differ from the main grid for the same field: "Invoice Group" here
            ' is on one line, and the from/to and composite date headers are worded differently.
            ' Changing a caption in one grid does not change the other.
            ClientInvoiceLine_ExportGrid_Columns.ClientInvoiceGroupName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTINVOICEGROUPNAME, ColumnType.Text_Plain, "Invoice Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.DispatchOrderNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.DISPATCHORDERNO, ColumnType.Numeric_Int, "Dispatch" & vbCrLf & "Order No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ClientInvoiceLine_ExportGrid_Columns.DispatchLoadNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.DISPATCHLOADNO, ColumnType.Numeric_Int, "Dispatch" & vbCrLf & "Load No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ClientInvoiceLine_ExportGrid_Columns.StocktakeRef = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.STOCKTAKEREF, ColumnType.Text_Plain, "Stocktake Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 5, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.CertificateNo = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CERTIFICATENO, ColumnType.Numeric_Int, "Destruction" & vbCrLf & "Certificate No", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "################0", "d0")
            ClientInvoiceLine_ExportGrid_Columns.PreSeparator136843 = New WinForms.Controls.Grids.GridColumn("PreSeparator136843", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceLine_ExportGrid_Columns.FromDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.FROMDATE, ColumnType.Text_Plain, "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ClientInvoiceLine_ExportGrid_Columns.ToDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.TODATE, ColumnType.Text_Plain, "To Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ' In the main grid the "Storage" prefix sits on the period from and to headers. Here
            ' it moves to the composite dates, so the same header word labels different fields in
            ' the two grids.
            ClientInvoiceLine_ExportGrid_Columns.CompositeStartDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.COMPOSITESTARTDATE, ColumnType.Text_Plain, "Storage" & vbCrLf & "From Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ClientInvoiceLine_ExportGrid_Columns.CompositeEndDate = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.COMPOSITEENDDATE, ColumnType.Text_Plain, "Storage" & vbCrLf & "End Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
            ClientInvoiceLine_ExportGrid_Columns.NoOfDays = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.NOOFDAYS, ColumnType.Numeric_Int, "Storage" & vbCrLf & "No of Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleRight, , , , "n0", "n0")
            ClientInvoiceLine_ExportGrid_Columns.StockLocationName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.STOCKLOCATIONNAME, ColumnType.Text_Plain, "Last Pallet", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 75, Nothing, Nothing, "Client Invoices")
            ClientInvoiceLine_ExportGrid_Columns.PreSeparator136825 = New WinForms.Controls.Grids.GridColumn("PreSeparator136825", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceLine_ExportGrid_Columns.ProcessedDateTime = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.PROCESSEDDATETIME, ColumnType.Text_Plain, "Processed Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Client Invoices", , , , , Drawing.ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
            ClientInvoiceLine_ExportGrid_Columns.PreSeparator136856 = New WinForms.Controls.Grids.GridColumn("PreSeparator136856", ColumnType.Separator, , 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing)
            ClientInvoiceLine_ExportGrid_Columns.ClientInvoiceLineStatusName = New WinForms.Controls.Grids.GridColumn(Silos.ClientInvoiceLine_ExportList.Fields.CLIENTINVOICELINESTATUSNAME, ColumnType.Text_Plain, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 50, Nothing, Nothing, "Client Invoices")
            ' Unlike the main grid, this grid's key field is CLIENTPRICEID rather than
            ' CLIENTINVOICELINEID.
            ClientInvoiceLine_ExportGrid = New WinForms.Controls.Grids.Grid("ClientInvoiceLine_ExportGrid", GetType(ClientInvoiceLine_ExportGrid_Columns), Silos.ClientInvoiceLine_ExportList.Fields.CLIENTPRICEID, Security.PermissionType.None, , , True, , , , "Client Invoices")

            ' The only tab in the strip is GridTab, and the second argument "Grid" matches
            ' GridTab.Name. GridTab's caption repeats the header title's literal "Invoiceable
            ' Activity Breakdown" as a separate string, so changing one does not change the other.
            Tabs = New WinForms.Layout.Tabs.TabStrip(New List(Of WinForms.Layout.Tabs.Tab) From {
                GridTab
            }, "Grid")

            ' Must run after Tabs exists and after _cfg is set at the top of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


    End Class
End Namespace

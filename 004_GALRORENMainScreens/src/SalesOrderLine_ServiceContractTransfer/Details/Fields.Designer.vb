Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_ServiceContractTransfer.Details
Public Class Fields
	Implements IFields
	Private ReadOnly _cfg As Configuration
	' Screen Name: SalesOrderLine_ServiceContractTransfer.Details

	' Implement IFields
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
	Public Property AppScreenID As Integer? = 4511
	Public Property Tabs As TabStrip
	Public Property MainTab As Tab
	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button
	Public Property EditSalesOrderButton As Button
	Public Property Main_SalesOrderTransferLine_AddAllButton As Button
	Public Property ConsignmentClientIDFilterComboBox As ComboBox
	Public Property ConsignmentClientIDFilterComboBox_Label As Label
	Public Property LocationIDFilterComboBox As ComboBox
	Public Property LocationIDFilterComboBox_Label As Label
	Public Property FilterAssetStatusIDFilterComboBox As ComboBox
	Public Property FilterAssetStatusIDFilterComboBox_Label As Label
	Public Property AssetTypeIDFilterComboBox As ComboBox
	Public Property AssetTypeIDFilterComboBox_Label As Label
	Public Property AssetModelIDFilterComboBox As ComboBox
	Public Property AssetModelIDFilterComboBox_Label As Label
	Public Property ManufacturerIDFilterComboBox As ComboBox
	Public Property ManufacturerIDFilterComboBox_Label As Label
	Public Property CurrentServiceContractIDFilterComboBox As ComboBox
	Public Property CurrentServiceContractIDFilterComboBox_Label As Label
	Public Property CriticalFailureCategoryIDFilterComboBox As ComboBox
	Public Property CriticalFailureCategoryIDFilterComboBox_Label As Label
	Public Property CurrentSalesOrderIDFilterSelector As NonMaskedTextBox
	Public Property CurrentSalesOrderID As Integer?
	Public Property CurrentSalesOrderIDFilterSelector_Button As Button
	Public Property CurrentSalesOrderIDFilterSelector_Label As Label
	Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
	Public Property AssetSerialNoFilterTextBox_Label As Label
	Public Property StockCageStockLocationNameFilterTextBox As NonMaskedTextBox
	Public Property StockCageStockLocationNameFilterTextBox_Label As Label
	Public Property IsNotPendingTransferFilterCheckBox As CheckBox
	Public Property IsNotPendingTransferFilterCheckBox_Label As Label
	Public Property ConsignmentClientID As Integer? = Nothing
	Public Property IsOpenTransfer As Boolean? = Nothing
	Public Property LocationID As Integer? = Nothing
	Public Property SalesOrderFullName As String = Nothing
	Public Property SalesOrderID As Integer? = Nothing
	Public Property Grid As Grid

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Select Assets for Service Contract Transfer"}
		Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
		Me.HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
		Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
		Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
		Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
		Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
		Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
		Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
		Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
		CType(Me.FilterPanelExpandedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		CType(Me.FilterPanelCollapsedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		CType(Me.Filter_ValidationLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.MainTab = New Tab() With {.Name = "Main", .Caption = "Select Assets for Service Contract Transfer"}
		Me.MainTab.ControlPermissions.SecurityGroup = "Consignment Asset Transfers"
		Me.MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
		CType(Me.MainCancelButton, BaseControl).DefaultTabStop = False
		Me.MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
		CType(Me.MainSaveButton, BaseControl).DefaultTabStop = False
		CType(Me.MainSaveButton, BaseControl).ControlPermissions.SecurityGroup = "Consignment Asset Transfers"
		Me.EditSalesOrderButton = New Button() With {.Caption = "Consignment Or&der >>", .Name = "EditSalesOrder", .Height = 29, .IsDataAction = False}
		CType(Me.EditSalesOrderButton, BaseControl).ControlPermissions.SecurityGroup = "Consignment Order Details"
		Me.Main_SalesOrderTransferLine_AddAllButton = New Button() With {.Caption = "&Add All Assets for Transfer", .Name = "SalesOrderTransferLine_AddAll", .Height = 23, .IsDataAction = True}
		CType(Me.Main_SalesOrderTransferLine_AddAllButton, BaseControl).ControlPermissions.SecurityGroup = "Consignment Asset Transfers"
		Me.ConsignmentClientIDFilterComboBox = New ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
		CType(Me.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAccess
		Me.ConsignmentClientIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client: *"}
		CType(Me.ConsignmentClientIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAccess
		Me.LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
		CType(Me.LocationIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.LocationIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location: *"}
		CType(Me.LocationIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.FilterAssetStatusIDFilterComboBox = New ComboBox() With {.Name = "FilterAssetStatusIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
		CType(Me.FilterAssetStatusIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.FilterAssetStatusIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Status: *"}
		CType(Me.FilterAssetStatusIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.AssetTypeIDFilterComboBox = New ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
		CType(Me.AssetTypeIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.AssetTypeIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type: *"}
		CType(Me.AssetTypeIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.AssetModelIDFilterComboBox = New ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
		CType(Me.AssetModelIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.AssetModelIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
		CType(Me.AssetModelIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.ManufacturerIDFilterComboBox = New ComboBox() With {.Name = "ManufacturerIDFilterComboBox", .IsFilter = True, .Height = 23}
		CType(Me.ManufacturerIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.ManufacturerIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Manufacturer:"}
		CType(Me.ManufacturerIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.CurrentServiceContractIDFilterComboBox = New ComboBox() With {.Name = "CurrentServiceContractIDFilterComboBox", .IsFilter = True, .Height = 23}
		CType(Me.CurrentServiceContractIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.CurrentServiceContractIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Service Contract:"}
		CType(Me.CurrentServiceContractIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.CriticalFailureCategoryIDFilterComboBox = New ComboBox() With {.Name = "CriticalFailureCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
		CType(Me.CriticalFailureCategoryIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.CriticalFailureCategoryIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Critical Failure Category:"}
		CType(Me.CriticalFailureCategoryIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.CurrentSalesOrderIDFilterSelector = New NonMaskedTextBox() With {.Name = "CurrentSalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
		CType(Me.CurrentSalesOrderIDFilterSelector, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAccess
		Me.CurrentSalesOrderIDFilterSelector_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Original Consignment Order:"}
		CType(Me.CurrentSalesOrderIDFilterSelector_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyAccess
		Me.CurrentSalesOrderIDFilterSelector_Button = New Button() With {.Caption = ">>"}
		Me.AssetSerialNoFilterTextBox = New NonMaskedTextBox() With {.Name = "AssetSerialNoFilterTextBox", .IsFilter = True, .Height = 23}
		CType(Me.AssetSerialNoFilterTextBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.AssetSerialNoFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Serial No:"}
		CType(Me.AssetSerialNoFilterTextBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.StockCageStockLocationNameFilterTextBox = New NonMaskedTextBox() With {.Name = "StockCageStockLocationNameFilterTextBox", .IsFilter = True, .Height = 23}
		CType(Me.StockCageStockLocationNameFilterTextBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.StockCageStockLocationNameFilterTextBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Cage Ref:"}
		CType(Me.StockCageStockLocationNameFilterTextBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.IsNotPendingTransferFilterCheckBox = New CheckBox() With {.Name = "IsNotPendingTransferFilterCheckBox", .IsFilter = True, .Height = 23}
		CType(Me.IsNotPendingTransferFilterCheckBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Me.IsNotPendingTransferFilterCheckBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exclude Pending Transfers?:"}
		CType(Me.IsNotPendingTransferFilterCheckBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.FullAccess
		Fields.Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.AssetID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETMODELID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.CriticalFailureCategoryID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CRITICALFAILURECATEGORYID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.CurrentSalesOrderID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CURRENTSALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.CurrentServiceContractID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CURRENTSERVICECONTRACTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.FilterAssetStatusID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.FILTERASSETSTATUSID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.IsNotPendingTransfer = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ISNOTPENDINGTRANSFER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.IsPendingTransfer = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ISPENDINGTRANSFER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.LocationID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.LOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.ManufacturerID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.MANUFACTURERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.PendingTransferSalesOrderID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.PENDINGTRANSFERSALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.SalesOrderID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.SALESORDERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.StockCageStockLocationName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.TrafficLightID = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.InvisibleAccess)
		Fields.Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.StockLayerStockLocationFullName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.STOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Stock Cage" & vbCrLf & "Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 152, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.PostSeparator110097 = New GridColumn("PostSeparator110097", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess)
		Fields.Grid_Columns.CurrentServiceContractName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CURRENTSERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.PostSeparator110136 = New GridColumn("PostSeparator110136", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess)
		Fields.Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 40, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.PendingTransferSalesOrderNo = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.PENDINGTRANSFERSALESORDERNO, ColumnType.Integer, "Pending Transfer" & vbCrLf & "Consignment Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0")
		Fields.Grid_Columns.AssetStatusName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.CriticalFailureCategoryName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CRITICALFAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.PostSeparator110126 = New GridColumn("PostSeparator110126", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess)
		Fields.Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.SalesOrderNo = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.SALESORDERNO, ColumnType.Integer, "Consignment" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0")
		Fields.Grid_Columns.PostSeparator117707 = New GridColumn("PostSeparator117707", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess)
		Fields.Grid_Columns.OwnerClientName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 25, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnlyAccess, False, False, False, False, 50, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing)
		Fields.Grid_Columns.PreSeparator115768 = New GridColumn("PreSeparator115768", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnlyAccess)
		Fields.Grid_Columns.IsSelected = New GridColumn(SalesOrderLine_ServiceContractTransferList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Consignment Asset Transfers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter)
		Dim _Grid_Columns_GridDropdownButton_MenuItem_EditAsset As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, False, DropDownButtonMenuItemType.Action, Nothing, Nothing)
		Dim _Grid_Columns_GridDropdownButton_MenuItem_EditSalesOrder As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Original Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Action, Nothing, Nothing)
		Dim _Grid_Columns_GridDropdownButton_MenuItem_EditSalesOrder_Transfer As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_EDITSALESORDER_TRANSFERBUTTON", "Pending Transfer Consignment Order Details >>", Nothing, "GridDropdownButton", "Consignment Order Details", False, False, DropDownButtonMenuItemType.Action, Nothing, Fields.Grid_Columns.IsPendingTransfer)
		Fields.Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {_Grid_Columns_GridDropdownButton_MenuItem_EditAsset, _Grid_Columns_GridDropdownButton_MenuItem_EditSalesOrder, _Grid_Columns_GridDropdownButton_MenuItem_EditSalesOrder_Transfer})
		Fields.Grid_Columns.IsSelected.RuleColumn = Fields.Grid_Columns.IsNotPendingTransfer
		Me.Grid = New Grid("Grid", GetType(Fields.Grid_Columns), SalesOrderLine_ServiceContractTransferList.Fields.SALESORDERLINEID, PermissionType.FullAccess, False, False, True, False, False, False, "Consignment Asset Transfers", False, Nothing, Nothing, Nothing, False, False)
		Me.Tabs = New TabStrip(New List(Of Tab) From {Me.MainTab}, "Main")
		Me.Tabs.UseCustomKeyHandlers(Me._cfg)
	End Sub

	Friend Class Grid_Columns
		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn
		Public Shared Property AssetID As GridColumn
		Public Shared Property AssetModelID As GridColumn
		Public Shared Property AssetTypeID As GridColumn
		Public Shared Property ConsignmentClientID As GridColumn
		Public Shared Property CriticalFailureCategoryID As GridColumn
		Public Shared Property CurrentSalesOrderID As GridColumn
		Public Shared Property CurrentServiceContractID As GridColumn
		Public Shared Property FilterAssetStatusID As GridColumn
		Public Shared Property IsNotPendingTransfer As GridColumn
		Public Shared Property IsPendingTransfer As GridColumn
		Public Shared Property LocationID As GridColumn
		Public Shared Property ManufacturerID As GridColumn
		Public Shared Property PendingTransferSalesOrderID As GridColumn
		Public Shared Property SalesOrderID As GridColumn
		Public Shared Property SalesOrderLineID As GridColumn
		Public Shared Property StockCageStockLocationName As GridColumn
		Public Shared Property TrafficLightID As GridColumn
		Public Shared Property AssetSerialNo As GridColumn
		Public Shared Property StockLayerStockLocationFullName As GridColumn
		Public Shared Property PostSeparator110097 As GridColumn
		Public Shared Property CurrentServiceContractName As GridColumn
		Public Shared Property PostSeparator110136 As GridColumn
		Public Shared Property AssetMatchTypeName As GridColumn
		Public Shared Property PendingTransferSalesOrderNo As GridColumn
		Public Shared Property AssetStatusName As GridColumn
		Public Shared Property CriticalFailureCategoryName As GridColumn
		Public Shared Property PostSeparator110126 As GridColumn
		Public Shared Property ConsignmentClientName As GridColumn
		Public Shared Property SalesOrderNo As GridColumn
		Public Shared Property PostSeparator117707 As GridColumn
		Public Shared Property OwnerClientName As GridColumn
		Public Shared Property AssetTypeName As GridColumn
		Public Shared Property AssetModelName As GridColumn
		Public Shared Property ManufacturerName As GridColumn
		Public Shared Property BadgeClientName As GridColumn
		Public Shared Property LabelClientName As GridColumn
		Public Shared Property PreSeparator115768 As GridColumn
		Public Shared Property IsSelected As GridColumn
		Public Shared Property GridDropdownButton As GridColumn
	End Class
End Class
End Namespace

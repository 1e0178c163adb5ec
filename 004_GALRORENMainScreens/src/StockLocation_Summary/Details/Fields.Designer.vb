Imports RalnoRo.WinForms
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security

Namespace StockLocation_Summary.Details
	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Controls.Labels.Label
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
		Public Property FilterPanelClearButton As Controls.Buttons.Button
		Public Property FilterPanelFilterButton As Controls.Buttons.Button
		Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
		Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
		Public Property FilterPanelCollapseButton As Controls.Buttons.Button
		Public Property FilterPanelExpandButton As Controls.Buttons.Button
		Public Property Filter_ValidationLabel As Controls.Labels.Label
		Public Property AppScreenID As Integer? = 5704
		Public Property Tabs As TabStrip
		Public Property StockLocation_SummaryTab As Tab
		Public Property StockLocation_ItemTab As Tab
		Public Property StockLocation_Summary_ExportToExcelButton As Controls.Buttons.Button
		Public Property StockLocation_Item_ExportToExcelButton As Controls.Buttons.Button
		Public Property LocationIDFilterComboBox As Controls.ComboBoxes.ComboBox
		Public Property LocationIDFilterComboBox_Label As Controls.Labels.Label
		Public Property HasAssetFilterCheckBox As Controls.CheckBoxes.CheckBox
		Public Property HasAssetFilterCheckBox_Label As Controls.Labels.Label
		Public Property HasNoAssetFilterCheckBox As Controls.CheckBoxes.CheckBox
		Public Property HasNoAssetFilterCheckBox_Label As Controls.Labels.Label
		Public Property StockLocation_Item_StockLocationStockLocationIDFilterComboBox As Controls.ComboBoxes.ComboBox
		Public Property StockLocation_Item_StockLocationStockLocationIDFilterComboBox_Label As Controls.Labels.Label
		Public Property StockLocation_Item_StockLocationTypeIDFilterComboBox As Controls.ComboBoxes.ComboBox
		Public Property StockLocation_Item_StockLocationTypeIDFilterComboBox_Label As Controls.Labels.Label
		Public Property StockLocation_Item_LocationIDFilter As Integer?
		Public Property StockLocation_SummaryGrid As Controls.Grids.Grid
		Public Property StockLocation_ItemGrid As Controls.Grids.Grid
		Public Property StockLocation_ItemReportGrid As Controls.Grids.Grid

#Region " Add your global variables here "

		Public Sub New(configuration As Configuration)


			_cfg = configuration

			HeaderPanelTitleLabel = New Controls.Labels.Label() With {
				.Font = Helpers.StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Warehouse Stock Locations"
			}

			HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
				.Font = Helpers.StyleHelper.GetFont(12),
				.ForeColor = System.Drawing.Color.Yellow
			}

			HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {
				.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = Helpers.StyleHelper.GetFont(8.25F),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}

			FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {
				.Caption = "Filters",
				.Font = Helpers.StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White
			}

			FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {
				.Caption = "Filters",
				.Font = Helpers.StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical
			}

			FilterPanelCollapseButton = New Controls.Buttons.Button With {
				.Caption = "<<",
				.Height = 29
			}

			FilterPanelExpandButton = New Controls.Buttons.Button With {
				.Caption = ">>",
				.Height = 29
			}

			FilterPanelFilterButton = New Controls.Buttons.Button With {
				.Caption = "&Filter",
				.Height = 29
			}

			FilterPanelClearButton = New Controls.Buttons.Button With {
				.Caption = "C&lear",
				.Height = 29
			}

			Filter_ValidationLabel = New Controls.Labels.Label() With {
				.Caption = "",
				.Font = Helpers.StyleHelper.GetFont(8, True),
				.ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))
			}

			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_SummaryTab = New Tab() With {
				.Name = "StockLocation_Summary",
				.Caption = "Summary"
			}

			StockLocation_SummaryTab.ControlPermissions.SecurityGroup = "Warehouse Reports"

			StockLocation_ItemTab = New Tab() With {
				.Name = "StockLocation_Item",
				.Caption = "Warehouse Stock Locations"
			}

			StockLocation_ItemTab.ControlPermissions.SecurityGroup = "Warehouse Reports"

			StockLocation_Summary_ExportToExcelButton = New Controls.Buttons.Button() With {
				.Caption = "E&xport to Excel",
				.Name = "ExportToExcel",
				.Height = 23,
				.IsDataAction = False
			}

			StockLocation_Summary_ExportToExcelButton.ControlPermissions.SecurityGroup = "Warehouse Reports"

			StockLocation_Item_ExportToExcelButton = New Controls.Buttons.Button() With {
				.Caption = "Ex&port To Excel",
				.Name = "ExportToExcel",
				.Height = 23,
				.IsDataAction = False
			}

			StockLocation_Item_ExportToExcelButton.ControlPermissions.SecurityGroup = "Warehouse Reports"

			LocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
				.Name = "LocationIDFilterComboBox",
				.IsRequired = True,
				.IsFilter = True,
				.Height = 23
			}

			LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			LocationIDFilterComboBox_Label = New Controls.Labels.Label() With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Location: *"
			}
			LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			HasAssetFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {
				.Name = "HasAssetFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}

			HasAssetFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			HasAssetFilterCheckBox_Label = New Controls.Labels.Label() With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Contains Assets?:"
			}
			HasAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			HasNoAssetFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {
				.Name = "HasNoAssetFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}

			HasNoAssetFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			HasNoAssetFilterCheckBox_Label = New Controls.Labels.Label() With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Does Not Contain Assets?:"
			}
			HasNoAssetFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_Item_StockLocationStockLocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
				.Name = "StockLocation_Item_StockLocationStockLocationIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_Item_StockLocationStockLocationIDFilterComboBox_Label = New Controls.Labels.Label() With {
				.IsFilterLabel = True,
				.Caption = "Stock Location:"
			}
			StockLocation_Item_StockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_Item_StockLocationTypeIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
				.Name = "StockLocation_Item_StockLocationTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			StockLocation_Item_StockLocationTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_Item_StockLocationTypeIDFilterComboBox_Label = New Controls.Labels.Label() With {
				.IsFilterLabel = True,
				.Caption = "Stock Location Type:"
			}
			StockLocation_Item_StockLocationTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			StockLocation_SummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.HasAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.HASASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.HasNoAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.HASNOASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.LocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.LOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.StockLocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.STOCKLOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.StockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.STOCKLOCATIONNAME, Controls.Grids.ColumnType.String, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_SummaryGrid_Columns.HandlingUnitCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.HANDLINGUNITCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Handling Units", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_SummaryGrid_Columns.StockCageNoHandlingUnitCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.STOCKCAGENOHANDLINGUNITCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Stock Cages Not in HU", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_SummaryGrid_Columns.DispatchPalletCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.DISPATCHPALLETCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Dispatch Pallets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_SummaryGrid_Columns.DeliveryPalletCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.DELIVERYPALLETCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Delivery Pallets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_SummaryGrid_Columns.AssetCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.ASSETCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_SummaryGrid_Columns.EditStockLocation_SummaryButton = New Controls.Grids.GridColumn("STOCKLOCATION_SUMMARYGRID_EDITSTOCKLOCATION_SUMMARYBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			StockLocation_SummaryGrid = New Controls.Grids.Grid("StockLocation_SummaryGrid", GetType(StockLocation_SummaryGrid_Columns), GALROREN.Common.DAL.Silos.StockLocation_Summary.Fields.STOCKLOCATIONID, PermissionType.Editable, False, False, False, False, False, False, "Warehouse Reports", False, Nothing, Nothing, Nothing, False, False)

			StockLocation_ItemGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.HasAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.HASASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.HasNoAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.HASNOASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.IsDispatchPallet = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ISDISPATCHPALLET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.IsHandlingUnit = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ISHANDLINGUNIT, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.IsNotDeliveryPallet = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ISNOTDELIVERYPALLET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.IsStockCage = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ISSTOCKCAGE, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.ItemStockLocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ITEMSTOCKLOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.LocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.LOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.StockLocationStockLocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.STOCKLOCATIONSTOCKLOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.StockLocationTypeID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.STOCKLOCATIONTYPEID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.StockLocationStockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, Controls.Grids.ColumnType.String, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.StockLocationTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.STOCKLOCATIONTYPENAME, Controls.Grids.ColumnType.String, "Stock Location Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.ItemStockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ITEMSTOCKLOCATIONNAME, Controls.Grids.ColumnType.String, "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 93, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemGrid_Columns.AssetCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ASSETCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			StockLocation_ItemGrid_Columns.EditStockLocation_HandlingUnitButton = New Controls.Grids.GridColumn("STOCKLOCATION_ITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Handling Units", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, StockLocation_ItemGrid_Columns.IsNotDeliveryPallet)

			StockLocation_ItemGrid = New Controls.Grids.Grid("StockLocation_ItemGrid", GetType(StockLocation_ItemGrid_Columns), GALROREN.Common.DAL.Silos.StockLocation_ItemList.Fields.ITEMSTOCKLOCATIONID, PermissionType.Editable, False, False, False, False, False, False, "Warehouse Reports", False, Nothing, Nothing, Nothing, False, False)

			StockLocation_ItemReportGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.HasAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.HASASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.HasNoAsset = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.HASNOASSET, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.ItemStockLocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.ITEMSTOCKLOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.LocationID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.LOCATIONID, Controls.Grids.ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NonVisible, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.StockLocationStockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, Controls.Grids.ColumnType.String, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 75, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.StockLocationTypeName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.STOCKLOCATIONTYPENAME, Controls.Grids.ColumnType.String, "Stock Location Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.ItemStockLocationName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.ITEMSTOCKLOCATIONNAME, Controls.Grids.ColumnType.String, "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 93, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StockLocation_ItemReportGrid_Columns.AssetCount = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.ASSETCOUNT, Controls.Grids.ColumnType.Integer, "No of" & vbCrLf & "Assets", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Warehouse Reports", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			StockLocation_ItemReportGrid = New Controls.Grids.Grid("StockLocation_ItemReportGrid", GetType(StockLocation_ItemReportGrid_Columns), GALROREN.Common.DAL.Silos.StockLocation_ItemReportList.Fields.ITEMSTOCKLOCATIONID, PermissionType.Editable, False, False, False, False, False, False, "Warehouse Reports", False, Nothing, Nothing, Nothing, False, False)


			Tabs = New TabStrip(
				New List(Of Tab)(
				New Tab() {StockLocation_SummaryTab, StockLocation_ItemTab}),
				"StockLocation_Summary"
				)

			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region

#Region "TabStrip: Tabs"


		Friend Structure StockLocation_SummaryGrid_Columns

			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
			Public Shared Property HasAsset As Controls.Grids.GridColumn
			Public Shared Property HasNoAsset As Controls.Grids.GridColumn
			Public Shared Property LocationID As Controls.Grids.GridColumn
			Public Shared Property StockLocationID As Controls.Grids.GridColumn
			Public Shared Property StockLocationName As Controls.Grids.GridColumn
			Public Shared Property HandlingUnitCount As Controls.Grids.GridColumn
			Public Shared Property StockCageNoHandlingUnitCount As Controls.Grids.GridColumn
			Public Shared Property DispatchPalletCount As Controls.Grids.GridColumn
			Public Shared Property DeliveryPalletCount As Controls.Grids.GridColumn
			Public Shared Property AssetCount As Controls.Grids.GridColumn
			Public Shared Property EditStockLocation_SummaryButton As Controls.Grids.GridColumn

		End Structure

		Friend Structure StockLocation_ItemGrid_Columns

			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
			Public Shared Property HasAsset As Controls.Grids.GridColumn
			Public Shared Property HasNoAsset As Controls.Grids.GridColumn
			Public Shared Property IsDispatchPallet As Controls.Grids.GridColumn
			Public Shared Property IsHandlingUnit As Controls.Grids.GridColumn
			Public Shared Property IsNotDeliveryPallet As Controls.Grids.GridColumn
			Public Shared Property IsStockCage As Controls.Grids.GridColumn
			Public Shared Property ItemStockLocationID As Controls.Grids.GridColumn
			Public Shared Property LocationID As Controls.Grids.GridColumn
			Public Shared Property StockLocationStockLocationID As Controls.Grids.GridColumn
			Public Shared Property StockLocationTypeID As Controls.Grids.GridColumn
			Public Shared Property StockLocationStockLocationName As Controls.Grids.GridColumn
			Public Shared Property StockLocationTypeName As Controls.Grids.GridColumn
			Public Shared Property ItemStockLocationName As Controls.Grids.GridColumn
			Public Shared Property AssetCount As Controls.Grids.GridColumn
			Public Shared Property EditStockLocation_HandlingUnitButton As Controls.Grids.GridColumn

		End Structure

		Friend Structure StockLocation_ItemReportGrid_Columns

			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
			Public Shared Property HasAsset As Controls.Grids.GridColumn
			Public Shared Property HasNoAsset As Controls.Grids.GridColumn
			Public Shared Property ItemStockLocationID As Controls.Grids.GridColumn
			Public Shared Property LocationID As Controls.Grids.GridColumn
			Public Shared Property StockLocationStockLocationName As Controls.Grids.GridColumn
			Public Shared Property StockLocationTypeName As Controls.Grids.GridColumn
			Public Shared Property ItemStockLocationName As Controls.Grids.GridColumn
			Public Shared Property AssetCount As Controls.Grids.GridColumn

		End Structure


#End Region

	End Class

End Namespace

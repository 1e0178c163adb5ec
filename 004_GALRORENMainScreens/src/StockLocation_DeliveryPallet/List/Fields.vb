' Builds every control and grid column definition for a list screen of delivery pallets, all
' inside the constructor: header labels, a collapsible filter panel with one text selector and
' three combo-box filters, a single tab, and one grid. Grid columns are kept in shared properties
' of the nested Grid_Columns structure, and the constructor fills them in order. The hidden
' IsActive and IsNotActive columns are created before the drop-down menu items that take them as
' arguments. All columns are assigned before the Grid receives the structure's type. The tab strip
' is built last and hooked to the stored configuration's key handlers.
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.GridControls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security

Namespace StockLocation_DeliveryPallet.List
	''' <summary>
	''' Holds the controls of one delivery-pallet list screen as public properties; nothing here
	''' lays them out or reacts to events, so callers read these properties after construction.
	''' </summary>
	Public Class Fields
		Implements IFields
		''' <summary>
		''' Kept from the constructor argument; in this class it is used only when the tab strip's
		''' custom key handlers are attached at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region " Controls "
		' --------------------------------------------------------------------------------
		Public Overloads Property HeaderPanelTitleLabel As Label
		''' <summary>
		''' The subtitle label is created without a caption, so it shows nothing until other code
		''' sets one.
		''' </summary>
		Public Overloads Property HeaderPanelSubTitleLabel As Label
		Public Overloads Property HeaderPanelUserInfoLabel As Label
		''' <summary>
		''' Clear and Filter are both given a height of 29 in the constructor, the same as the
		''' collapse and expand buttons.
		''' </summary>
		Public Overloads Property FilterPanelClearButton As Button
		Public Overloads Property FilterPanelFilterButton As Button
		Public Overloads Property FilterPanelExpandedFilterLabel As Label
		Public Overloads Property FilterPanelCollapsedFilterLabel As Label
		Public Overloads Property FilterPanelCollapseButton As Button
		Public Overloads Property FilterPanelExpandButton As Button
		Public Overloads Property Filter_ValidationLabel As Label
		''' <summary>
		''' Nullable and set by its initialiser before the constructor body runs; callers may
		''' overwrite it after construction.
		''' </summary>
		Public Overloads Property AppScreenID As Integer? = 5490

		' --------------------------------------------------------------------------------
		Public Property Tabs As TabStrip
		''' <summary>
		''' The only tab placed in Tabs, and the name "Grid" passed to the TabStrip matches this
		''' tab's Name.
		''' </summary>
		Public Property GridTab As Tab
#End Region 'Controls

#Region " Filters "
		' --------------------------------------------------------------------------------
		Public Overloads Property SalesOrderIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Not assigned anywhere in this class, so it stays Nothing until other code stores a
		''' chosen order here.
		''' </summary>
		Public Overloads Property SalesOrderID As Integer?
		''' <summary>
		''' A separate "&gt;&gt;" button sits beside the sales-order text box, which is the one
		''' filter that is not a combo box.
		''' </summary>
		Public Overloads Property SalesOrderIDFilterSelector_Button As Button
		Public Overloads Property SalesOrderIDFilterSelector_Label As Label

		''' <summary>
		''' None of the three combo boxes is given items here, so their lists start empty until
		''' filled elsewhere.
		''' </summary>
		Public Overloads Property LocationIDFilterComboBox As ComboBox
		Public Overloads Property LocationIDFilterComboBox_Label As Label

		Public Overloads Property ParentStockLocationIDFilterComboBox As ComboBox
		Public Overloads Property ParentStockLocationIDFilterComboBox_Label As Label

		Public Overloads Property StockLocationStatusIDFilterComboBox As ComboBox
		Public Overloads Property StockLocationStatusIDFilterComboBox_Label As Label

		''' <summary>
		''' Explicitly initialised to Nothing, like SalesOrderID, so code reading it must handle a
		''' missing value.
		''' </summary>
		Public Property SalesOrderFullName As String = Nothing
#End Region 'Filters

#Region " Grids "
		' --------------------------------------------------------------------------------
		Public Overloads Property Grid As Grid
#End Region 'Grids

		''' <summary>
		''' Order matters: the hidden IsActive and IsNotActive columns must already be assigned
		''' before the menu items that take them are created. If they were not, those items would
		''' receive Nothing, the default of an unassigned shared property.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			' --------------------------------------------------------------------------------

			HeaderPanelTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Delivery Pallets"
			}

			' Yellow at 12 points sets the subtitle apart from the white 14-point title above it.
			HeaderPanelSubTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' Caption joins the current user's display name and role with " - ", so a user shown
			' as "Store User" with role "Admin" reads "Store User - Admin". AutoSize is off, so
			' the text is right-aligned within whatever width the layout gives the label.
			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = Drawing.ContentAlignment.TopRight
			}


			' Two labels share the "Filters" caption: this horizontal one belongs to the expanded
			' panel, and the next one is turned vertical for the narrow collapsed panel.
			FilterPanelExpandedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White
			}

			FilterPanelCollapsedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical
			}

			' The collapse button shows "<<" and the expand button ">>", one for each panel state.
			FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
			' The ampersand in each caption follows the WinForms access-key convention, marking F
			' in Filter and L in Clear.
			FilterPanelFilterButton = New Button() With {
				.Caption = "&Filter",
				.Height = 29
			}
			FilterPanelClearButton = New Button() With {
				.Caption = "C&lear",
				.Height = 29
			}

			' Starts with an empty caption in bold 8-point yellow, so filter validation messages
			' only appear once code writes a caption.
			Filter_ValidationLabel = New Label() With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = Color.FromArgb(255, 247, 91)
			}

			' These three panel labels get FullAccess design permission, as the combo-box filters
			' do further down.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			' --------------------------------------------------------------------------------

			GridTab = New Tab() With {.Name = "Grid", .Caption = "Delivery Pallets"}
			' "Delivery Pallets" is the same security group given to every visible grid column and
			' to three of the five menu items below.
			GridTab.ControlPermissions.SecurityGroup = "Delivery Pallets"

			' --------------------------------------------------------------------------------

			SalesOrderIDFilterSelector = New NonMaskedTextBox() With {.Name = "SalesOrderIDFilterSelector", .IsFilter = True, .Height = 23}
			' The sales-order selector and its label get ReadOnly design permission, while the
			' three combo-box filters and their labels get FullAccess.
			SalesOrderIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			SalesOrderIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Order:"}
			SalesOrderIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			SalesOrderIDFilterSelector_Button = New Button() With {.Caption = ">>"}

			LocationIDFilterComboBox = New ComboBox() With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
			LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Location:"}
			LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			ParentStockLocationIDFilterComboBox = New ComboBox() With {.Name = "ParentStockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
			ParentStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			ParentStockLocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Location:"}
			ParentStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			StockLocationStatusIDFilterComboBox = New ComboBox() With {.Name = "StockLocationStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
			StockLocationStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			StockLocationStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
			StockLocationStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

			' --------------------------------------------------------------------------------

			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The six COLUMN_ housekeeping columns are all hidden Text columns with no header.
			' Only COLUMN_ERRORBUTTON has a width (21) and a pin position (left).
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Pinned to the left with width 21, even though its permission is Hidden like the
			' other housekeeping columns.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' IsActive and IsNotActive are hidden check-box columns. They are passed as the last
			' argument to the move, complete and undo menu items, IsActive for the first two and
			' IsNotActive for undo.
			Grid_Columns.IsActive = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNotActive = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.ISNOTACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The ID columns are hidden numeric columns named by the DAL field constants.
			Grid_Columns.LocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.LOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ParentStockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.PARENTSTOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesOrderID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.SALESORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' StockLocationID is also passed to the Grid constructor as its third argument,
			' alongside the type of this structure.
			Grid_Columns.StockLocationID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.StockLocationStatusID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' TrafficLightID is hidden like the other ID columns.
			Grid_Columns.TrafficLightID = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' vbCrLf splits the header text over two lines ("Delivery" / "Pallet"). The 75 in the
			' eleventh argument also appears as 50 for the Location and Status columns.
			Grid_Columns.StockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Delivery" & vbCrLf & "Pallet", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
				False, False, False, False, 75, Nothing, Nothing, "Delivery Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Location and Status are visible read-only text columns, each passing 50 in the same
			' eleventh position.
			Grid_Columns.LocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
				False, False, False, False, 50, Nothing, Nothing, "Delivery Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ParentStockLocationName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.PARENTSTOCKLOCATIONNAME, ColumnType.Text, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
				False, False, False, False, 75, Nothing, Nothing, "Delivery Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only right-aligned numeric visible column: width 60 in the fourth argument, an
			' Average summary, and the "n0" format. In an English culture, an average of 1234.6
			' would therefore display as "1,235".
			Grid_Columns.SalesOrderLineCount = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.SALESORDERLINECOUNT, ColumnType.Numeric, "No of" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Delivery Pallets", ColumnSummaryType.Average, "n0", False, Nothing,
				Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Status is the last data column; the drop-down column is added after it and pinned
			' right.
			Grid_Columns.StockLocationStatusName = New GridColumn(GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,
				False, False, False, False, 50, Nothing, Nothing, "Delivery Pallets", ColumnSummaryType.None, Nothing, False, Nothing,
				Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The first menu item passes True then False for the two flags and Nothing as its last
			' argument, so unlike three of the items below it is tied to no flag column. Its
			' fourth argument names the GridDropdownButton column that hosts it.
			Dim SalesOrderDropDownMenu As New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Consignment Order >>",
				Nothing, "GridDropdownButton", "Consignment Order Details", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)

			' Must run after Grid_Columns.IsActive is assigned, or this item would receive Nothing
			' as its last argument.
			Dim StockLocationMoveDropDownMenu As New DropDownButtonMenuItem(
				"GRID_EDITSTOCKLOCATION_MOVEBUTTON", "Move Delivery Pallet", Nothing, "GridDropdownButton", "Stock Location Move",
				False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsActive)

			' Print Label passes False for both flags and Nothing as its last argument.
			Dim PrintLabelDropDownMenu As New DropDownButtonMenuItem(
				"GRID_PRINTLABELBUTTON", "Print Label", Nothing, "GridDropdownButton", "Delivery Pallets",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)

			' Complete and Undo are a pair with the same flags that differ only in their last
			' argument: IsActive here and IsNotActive for undo.
			Dim StockLocationDeliveryPalletCheckInDropDownMenu As New DropDownButtonMenuItem(
				"GRID_STOCKLOCATION_DELIVERYPALLETCHECKINBUTTON", "Complete Pallet", Nothing, "GridDropdownButton", "Delivery Pallets",
				False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsActive)

			' Takes IsNotActive, the complementary flag column to the one given to Complete
			' Pallet.
			Dim UndoDeliveryPalletCheckInDropDownMenu As New DropDownButtonMenuItem(
				"GRID_UNDOSTOCKLOCATION_DELIVERYPALLETCHECKINBUTTON", "Undo Pallet Completion", Nothing, "GridDropdownButton", "Delivery Pallets",
				False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotActive)

			' Pinned right with width 100 and security group "Universal Full Access". Its menu
			' lists the five items in the order they appear in the array.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100,
				PinnedColumnPosition.Right, PermissionType.FullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
				ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
				New List(Of DropDownButtonMenuItem)(New DropDownButtonMenuItem() {
			 SalesOrderDropDownMenu,
			 StockLocationMoveDropDownMenu,
			 PrintLabelDropDownMenu,
			 StockLocationDeliveryPalletCheckInDropDownMenu,
			 UndoDeliveryPalletCheckInDropDownMenu}), Nothing, Nothing, Nothing)

			' --------------------------------------------------------------------------------

			Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.Fields.STOCKLOCATIONID, PermissionType.FullAccess, False, False, True, False, True, False, "Delivery Pallets", False, Nothing, Nothing, Nothing, False, False)

			' --------------------------------------------------------------------------------

			Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")

			' Called last, after Tabs exists, and passes the configuration stored at the start of
			' the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Holds no instance data, only shared properties. Each new Fields therefore replaces the
		''' column objects that any earlier instance created.
		''' </summary>
		Friend Structure Grid_Columns

#Region " GridDefaultColumns "
			''' <summary>
			''' Housekeeping columns, all assigned as hidden by the constructor.
			''' </summary>
			Public Shared Property [COLUMN_ISVALID] As GridColumn
			Public Shared Property [COLUMN_HASCHANGED] As GridColumn
			Public Shared Property [COLUMN_ISDELETED] As GridColumn
			Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
			Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
			Public Shared Property [COLUMN_ERRORTEXT] As GridColumn
#End Region ' GridDefaultColumns

#Region " GridActivePluginColumns "
			''' <summary>
			''' Hidden columns carrying flags and IDs; IsActive and IsNotActive double as menu-item
			''' conditions.
			''' </summary>
			Public Shared Property [IsActive] As GridColumn
			Public Shared Property [IsNotActive] As GridColumn
			Public Shared Property [LocationID] As GridColumn
			Public Shared Property [ParentStockLocationID] As GridColumn
			Public Shared Property [SalesOrderID] As GridColumn
			Public Shared Property [StockLocationID] As GridColumn
			Public Shared Property [StockLocationStatusID] As GridColumn
			Public Shared Property [TrafficLightID] As GridColumn
#End Region ' GridActivePluginColumns

#Region " GridColumns "
			''' <summary>
			''' The visible, read-only data columns shown in the grid.
			''' </summary>
			Public Shared Property [StockLocationName] As GridColumn
			Public Shared Property [LocationName] As GridColumn
			Public Shared Property [ParentStockLocationName] As GridColumn
			Public Shared Property [SalesOrderLineCount] As GridColumn
			Public Shared Property [StockLocationStatusName] As GridColumn
#End Region

#Region " Grid DropDownButton "
			''' <summary>
			''' Hosts the five related-action menu items and is the only column given FullAccess
			''' permission.
			''' </summary>
			Public Shared Property [GridDropdownButton] As GridColumn
#End Region

		End Structure

	End Class
End Namespace

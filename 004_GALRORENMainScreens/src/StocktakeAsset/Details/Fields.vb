' Builds every control that a stocktake-asset screen needs, all inside one constructor: header
' labels, a collapsible filter panel, one tab with three action buttons, three filter inputs, and
' a grid of stocktake assets. Each control gets its caption, font, height and permission settings
' when it is created, and no layout is done here. The grid's columns are held in shared properties
' of a nested structure. All of those columns are assigned before the Grid is built from that
' structure's type. The tab strip is assembled last and wired to the configuration passed into the
' constructor.
Imports RalnoRo.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace StocktakeAsset.Details

	''' <summary>
	''' Exposes the screen's controls and a set of nullable state values as public properties.
	''' Nothing in this class reads back from the controls or from the state properties, so their
	''' values are whatever the constructor or a caller assigns.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Captured from the constructor argument and used only once, when the tab strip's key
		''' handlers are wired up at the end of construction; being ReadOnly, it cannot be replaced
		''' afterwards.
		''' </summary>
		Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' The constructor gives the title a fixed caption, while the subtitle is created with a
		''' yellow colour but no caption.
		''' </summary>
		Property HeaderPanelTitleLabel As Label
		Property HeaderPanelSubTitleLabel As Label
		Property HeaderPanelUserInfoLabel As Label

		''' <summary>
		''' All four filter-panel buttons are created with the same height of 29, matching the tab's
		''' action buttons.
		''' </summary>
		Property FilterPanelClearButton As Button
		Property FilterPanelFilterButton As Button
		''' <summary>
		''' Two separate "Filters" labels exist with the same caption and font; only the collapsed
		''' one is given vertical text orientation.
		''' </summary>
		Property FilterPanelExpandedFilterLabel As Label
		Property FilterPanelCollapsedFilterLabel As Label
		Property FilterPanelCollapseButton As Button
		Property FilterPanelExpandButton As Button
		''' <summary>
		''' Starts with an empty caption and bold 8-point text, and is the only label here given an
		''' explicit RGB colour.
		''' </summary>
		Property Filter_ValidationLabel As Label
		''' <summary>
		''' Nullable, so it can be cleared to Nothing; it starts with the default shown and is not
		''' read anywhere in this class.
		''' </summary>
		Property AppScreenID As Integer? = 5721

		''' <summary>
		''' Assigned only at the very end of the constructor, after the tab it holds has been
		''' created.
		''' </summary>
		Property Tabs As TabStrip

		'Tabs
		Property StocktakeAssetTab As Tab

		'Tab: StocktakeAssets
		Property AddStocktakeAssetButton As Button
		''' <summary>
		''' Like the add button, this is marked as a data action and has its own security group,
		''' separate from the tab's.
		''' </summary>
		Property EditStocktakeStockLocation_StockCageCompleteButton As Button
		''' <summary>
		''' Unlike the other two tab buttons, this one is created with IsDataAction set to False.
		''' </summary>
		Property EditStocktakeButton As Button

		'Tab: StocktakeAssets - Filters
		Property StocktakeStockLocationNameFilterTextBox As NonMaskedTextBox
		''' <summary>
		''' The only filter control marked IsRequired; its label caption carries a trailing asterisk
		''' to match.
		''' </summary>
		Property StocktakeStockLocationNameFilterTextBox_Label As Label
		''' <summary>
		''' The two check-box filters are marked IsFilter but not IsRequired, so they do not need a
		''' value.
		''' </summary>
		Property IsRecentFilterCheckBox As CheckBox
		Property IsRecentFilterCheckBox_Label As Label
		Property IsCurrentUserFilterCheckBox As CheckBox
		Property IsCurrentUserFilterCheckBox_Label As Label

		''' <summary>
		''' These flags are Boolean? defaulting to Nothing, so "not set" can be told apart from an
		''' explicit False.
		''' </summary>
		Property IsCancelled As Boolean? = Nothing
		Property IsComplete As Boolean? = Nothing
		Property IsDispatchPalletAssetWithReSort As Boolean? = Nothing
		Property IsStockCageAssetWithoutReSort As Boolean? = Nothing

		'Tab: StocktakeAssets - other
		Property StocktakeFullName As String = Nothing
		''' <summary>
		''' Both IDs are nullable and start as Nothing; nothing in this class assigns them.
		''' </summary>
		Property StocktakeID As Integer? = Nothing
		Property StocktakeStockLocationID As Integer? = Nothing
		''' <summary>
		''' A separate nullable flag, paired by name with the stock location ID above; it also
		''' starts as Nothing.
		''' </summary>
		Property StocktakeStockLocationID_IsComplete As Boolean? = Nothing

		'Tab: StocktakeAsset Grid
		Property StocktakeAssetGrid As Grid

		''' <summary>
		''' Order matters: every GridColumn shared property must be assigned before the Grid
		''' constructor is given the structure's type. The menu items must also exist before the
		''' dropdown column that lists them. Each call overwrites the shared column properties, so
		''' every Fields instance ends up pointing at the columns made by the most recent
		''' construction.
		''' </summary>
		Sub New(configuration As RalnoRo.WinForms.Base.Configuration)

			' Stored first so that it is available for the tab strip call at the end.
			_cfg = configuration

			' Title text uses a 14-point font, neither bold nor italic, judging by the two False
			' flags that the validation label sets to True for bold.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add Stocktake Assets"}
			' The subtitle's size is written as 14 - 2, giving 12 points, so it stays two points
			' under the title if the title size changes.
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(14 - 2, False, False), .ForeColor = Color.Yellow}
			' The interpolated caption is evaluated once, here. It joins the current user's
			' display name and role with " - ", and it does not update if the current user changes
			' later.
			HeaderPanelUserInfoLabel = New Label With {
			.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}", .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			' Same caption and font as the collapsed label below; only the orientation differs.
			FilterPanelExpandedFilterLabel = New Label With {
			.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}

			FilterPanelCollapsedFilterLabel = New Label With {
			.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

			' The "<<" and ">>" captions are the only text on these two buttons, and both share
			' the panel's standard height of 29.
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

			' The ampersand marks the next letter as the access key, following the usual WinForms
			' caption convention: F for Filter and L for Clear.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' The colour is built from three RGB components, 255, 247 and 91. Each is cast to Byte
			' and back to Integer, so a component outside 0 to 255 would fail the Byte conversion
			' with an overflow error instead of being passed on.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}

			'Default the permissions for all Labels here to be Universal..
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

			'**************************************************************************************************************************************************
			'**************************************************************************************************************************************************
			'Tab: StocktakeAsset
			'**************************************************************************************************************************************************
			'**************************************************************************************************************************************************
			StocktakeAssetTab = New Tab With {
			.Name = "StocktakeAsset", .Caption = "Stocktake Assets"
			}

			' The tab is placed in the "Stocktake" security group, the same group as the
			' EditStocktake button.
			StocktakeAssetTab.ControlPermissions.SecurityGroup = "Stocktake"

			' "Asset ReSort" is the security group for adding assets, a different group from the
			' tab that holds the button; Alt+A is its access key.
			AddStocktakeAssetButton = New Button With {.Caption = "&Add Assets", .Name = "AddStocktakeAsset", .Height = 29, .IsDataAction = True}
			AddStocktakeAssetButton.ControlPermissions.SecurityGroup = "Asset ReSort"

			' Placed in the "Stocktake Complete" group; the ampersand before k in the caption
			' makes K the access key.
			EditStocktakeStockLocation_StockCageCompleteButton = New Button With {.Caption = "Complete Stoc&k Item", .Name = "EditStocktakeStockLocation_StockCageComplete", .Height = 29, .IsDataAction = True}
			EditStocktakeStockLocation_StockCageCompleteButton.ControlPermissions.SecurityGroup = "Stocktake Complete"

			' Shares the tab's "Stocktake" group, and its caption has no ampersand, so it has no
			' access key.
			EditStocktakeButton = New Button With {.Caption = "Stocktake >>", .Name = "EditStocktake", .Height = 29, .IsDataAction = False}
			EditStocktakeButton.ControlPermissions.SecurityGroup = "Stocktake"

			'**************************************************************************************************************************************************
			'Filters
			'**************************************************************************************************************************************************
			StocktakeStockLocationNameFilterTextBox = New NonMaskedTextBox With {.Name = "StocktakeStockLocationNameFilterTextBox", .IsRequired = True, .IsFilter = True, .Height = 23}
			' Filter controls and their labels are all given universal full access at design time,
			' unlike the action buttons, which rely on security groups.
			StocktakeStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
			' IsFilterLabel ties this label to the filter area, and its white text matches the
			' other filter labels.
			StocktakeStockLocationNameFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Stock Item Ref: *"}
			StocktakeStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

			'**************************************************************************************************************************************************
			'Filters
			'**************************************************************************************************************************************************
			IsRecentFilterCheckBox = New CheckBox With {.Name = "IsRecentFilterCheckBox", .IsFilter = True, .Height = 23}
			' Same permission default as the text box filter, so both check boxes stay usable
			' whatever the user's security groups.
			IsRecentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
			' The caption says the list is limited to the last 10 items; nothing in this class
			' applies that limit.
			IsRecentFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show Last 10 Items Only?:"}
			IsRecentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

			' This check box and its label follow the same pattern as the recent-items pair:
			' IsFilter set, height 23, universal full access.
			IsCurrentUserFilterCheckBox = New CheckBox With {.Name = "IsCurrentUserFilterCheckBox", .IsFilter = True, .Height = 23}
			IsCurrentUserFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess
			' Caption only; nothing in this class filters by user.
			IsCurrentUserFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Show My Items Only?:"}
			IsCurrentUserFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.UniversalFullAccess

			'**************************************************************************************************************************************************
			'**************************************************************************************************************************************************
			'Grid: StocktakeAssetGrid
			'**************************************************************************************************************************************************
			'**************************************************************************************************************************************************
			StocktakeAssetGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The COLUMN_ housekeeping columns, from COLUMN_ISVALID to COLUMN_ERRORTEXT, are text
			' columns with no header, under UniversalNoAccess, and use fixed string names rather
			' than the data field constants.
			StocktakeAssetGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only hidden housekeeping column with a value in the fourth argument (21), and
			' the only one pinned to the left edge of the grid.
			StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The ID and flag columns from here on are bound to StocktakeAsset_FullList field
			' names and also use UniversalNoAccess. They carry row data for other logic without a
			' header caption.
			StocktakeAssetGrid_Columns.AssetID = New GridColumn(StocktakeAsset_FullList.Fields.ASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.ExpectedStockLocationID = New GridColumn(StocktakeAsset_FullList.Fields.EXPECTEDSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' HasNoReSort and HasReSort are passed to the dropdown menu items below, so they must
			' be assigned before those items are created.
			StocktakeAssetGrid_Columns.HasNoReSort = New GridColumn(StocktakeAsset_FullList.Fields.HASNORESORT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.HasReSort = New GridColumn(StocktakeAsset_FullList.Fields.HASRESORT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' IsCurrentUser and IsRecent are Boolean columns whose names match the two filter
			' check boxes; nothing here links them.
			StocktakeAssetGrid_Columns.IsCurrentUser = New GridColumn(StocktakeAsset_FullList.Fields.ISCURRENTUSER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISDISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsExpectedInDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISEXPECTEDINDISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsNotDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISNOTDISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsNotExpectedInDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISNOTEXPECTEDINDISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsNotReSortedToDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISNOTRESORTEDTODISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsRecent = New GridColumn(StocktakeAsset_FullList.Fields.ISRECENT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.IsReSortedToDispatchPallet = New GridColumn(StocktakeAsset_FullList.Fields.ISRESORTEDTODISPATCHPALLET, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.ReSortStockLocationID = New GridColumn(StocktakeAsset_FullList.Fields.RESORTSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.StockLocationID = New GridColumn(StocktakeAsset_FullList.Fields.STOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' This column's field constant is the same one passed to the Grid constructor as its
			' key field.
			StocktakeAssetGrid_Columns.StocktakeAssetID = New GridColumn(StocktakeAsset_FullList.Fields.STOCKTAKEASSETID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.StocktakeID = New GridColumn(StocktakeAsset_FullList.Fields.STOCKTAKEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.StocktakeStockLocationName = New GridColumn(StocktakeAsset_FullList.Fields.STOCKTAKESTOCKLOCATIONNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.TempStockLocationID = New GridColumn(StocktakeAsset_FullList.Fields.TEMPSTOCKLOCATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.TrafficLightID = New GridColumn(StocktakeAsset_FullList.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.UniversalNoAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Visible columns from here on are read-only, placed in the "Stocktake" group, and
			' have captions. The 25 in the eleventh argument is the base figure that later columns
			' add to.
			StocktakeAssetGrid_Columns.AssetSerialNo = New GridColumn(StocktakeAsset_FullList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The vbCrLf splits the header over two lines. 25 + 127 evaluates to 152 in the same
			' argument position that Serial No sets to 25.
			StocktakeAssetGrid_Columns.ExpectedStockLayerStockLocationFullName = New GridColumn(StocktakeAsset_FullList.Fields.EXPECTEDSTOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Expected" & vbCrLf & "Stock Item Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 127, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' 25 + 129 evaluates to 154, two more than the expected-location column; the
			' temp-location column below uses the same sum.
			StocktakeAssetGrid_Columns.ReSortStockLayerStockLocationFullName = New GridColumn(StocktakeAsset_FullList.Fields.RESORTSTOCKLAYERSTOCKLOCATIONFULLNAME, ColumnType.Text, "Re-Sorted to" & vbCrLf & "Stock Item Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 129, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.TempStockLocationFullName = New GridColumn(StocktakeAsset_FullList.Fields.TEMPSTOCKLOCATIONFULLNAME, ColumnType.Text, "Re-Sorted to Temp" & vbCrLf & "Stock Cage Ref & Layer", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 129, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Separator columns have no data field. They use a fixed name, the Separator column
			' type and a value of 5 in the fourth argument.
			StocktakeAssetGrid_Columns.PreSeparator134724 = New GridColumn("PreSeparator134724", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Right-aligned integer column with 25 + 35 = 60 in the fourth argument. The custom
			' pattern of # placeholders ending in 0 shows at least one digit and no group
			' separators, and "d0" is the standard decimal format.
			StocktakeAssetGrid_Columns.DispatchOrderNo = New GridColumn(StocktakeAsset_FullList.Fields.DISPATCHORDERNO, ColumnType.Integer, "Dispatch Order No", 25 + 35, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			StocktakeAssetGrid_Columns.AssetTypeName = New GridColumn(StocktakeAsset_FullList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Model, both client-name columns and the service contract column all use 25 + 25 = 50
			' in the eleventh argument.
			StocktakeAssetGrid_Columns.AssetModelName = New GridColumn(StocktakeAsset_FullList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.ConsignmentClientName = New GridColumn(StocktakeAsset_FullList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The caption's second line reads "(or Suggested)"; the field bound is a composite
			' owner client name.
			StocktakeAssetGrid_Columns.CompositeOwnerClientName = New GridColumn(StocktakeAsset_FullList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeAssetGrid_Columns.ServiceContractName = New GridColumn(StocktakeAsset_FullList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25 + 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			StocktakeAssetGrid_Columns.PreSeparator128201 = New GridColumn("PreSeparator128201", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The value 4 in the eleventh argument is far smaller than the other text columns' 25
			' or more.
			StocktakeAssetGrid_Columns.AddedByUserInitials = New GridColumn(StocktakeAsset_FullList.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Stocktake By", Nothing, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 4, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Declared as a Text column, yet it is given the custom date pattern "dd MMM yyyy
			' HH:mm" (day, abbreviated month, year, 24-hour time) twice. Its fourth argument is 25
			' * 4 + 40 = 140, and the text is centred.
			StocktakeAssetGrid_Columns.AddedDateTime = New GridColumn(StocktakeAsset_FullList.Fields.ADDEDDATETIME, ColumnType.Text, "Stocktake Date/Time", 25 * 4 + 40, PinnedColumnPosition.None, PermissionType.UniversalReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

			' This separator, the status column and the dropdown column are the three pinned to
			' the right edge.
			StocktakeAssetGrid_Columns.PreSeparator128166 = New GridColumn("PreSeparator128166", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.UniversalReadOnlyAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Status keeps the base figure of 25 and, being pinned right, sits beside the dropdown
			' column.
			StocktakeAssetGrid_Columns.StocktakeItemStatusName = New GridColumn(StocktakeAsset_FullList.Fields.STOCKTAKEITEMSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.UniversalReadOnlyAccess, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The asset item is the only menu item with True in the sixth argument. It passes
			' Nothing as its last argument, so it is not tied to a grid column.
			Dim editAssetMenuItem As New DropDownButtonMenuItem("STOCKTAKEASSETGRID_EDITASSETBUTTON", "Asset Details >>", Nothing, "GridDropdownButton", "Assets", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
			' Tied to HasNoReSort, while the next three items are tied to HasReSort, so the
			' stocktake stock item and the re-sort items depend on opposite flags.
			Dim editStockCageMenuItem As New DropDownButtonMenuItem("STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", "Stocktake Stock Item >>", Nothing, "GridDropdownButton", "Stock Cages", False, False, DropDownButtonMenuItemType.Standard, Nothing, StocktakeAssetGrid_Columns.HasNoReSort)
			' The expected, re-sorted and temp items all pass the same HasReSort column and the
			' same "Stock Cages" group.
			Dim editExpectedStockCageMenuItem As New DropDownButtonMenuItem("STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_EXPECTEDBUTTON", "Expected Stock Item >>", Nothing, "GridDropdownButton", "Stock Cages", False, False, DropDownButtonMenuItemType.Standard, Nothing, StocktakeAssetGrid_Columns.HasReSort)
			Dim editReSortStockCageMenuItem As New DropDownButtonMenuItem("STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_RESORTBUTTON", "Re-Sorted to Stock Item >>", Nothing, "GridDropdownButton", "Stock Cages", False, False, DropDownButtonMenuItemType.Standard, Nothing, StocktakeAssetGrid_Columns.HasReSort)
			Dim editTempStockCageMenuItem As New DropDownButtonMenuItem("STOCKTAKEASSETGRID_EDITSTOCKLOCATION_STOCKCAGE_TEMPBUTTON", "Re-Sorted to Temp Stock Cage >>", Nothing, "GridDropdownButton", "Stock Cages", False, False, DropDownButtonMenuItemType.Standard, Nothing, StocktakeAssetGrid_Columns.HasReSort)

			' The fourth argument is 4 * 25 = 100. The five menu items are listed in the order
			' they appear, and the column uses the "Universal Full Access" group rather than
			' "Stocktake".
			StocktakeAssetGrid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 4 * 25, PinnedColumnPosition.Right, PermissionType.UniversalFullAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
				New List(Of DropDownButtonMenuItem) From {editAssetMenuItem, editStockCageMenuItem, editExpectedStockCageMenuItem, editReSortStockCageMenuItem, editTempStockCageMenuItem},
				Nothing, Nothing, Nothing)

			' Receives the column structure's type rather than a column list. It is keyed on the
			' stocktake asset ID field and given full access, and the "Stocktake" group matches
			' the visible columns.
			StocktakeAssetGrid = New Grid("StocktakeAssetGrid", GetType(StocktakeAssetGrid_Columns), StocktakeAsset_FullList.Fields.STOCKTAKEASSETID,
						PermissionType.UniversalFullAccess, False, False,
						True, False, False,
						False, "Stocktake", False, Nothing, Nothing, Nothing, False, False)

			'Define the StocktakeAsset Tab Layout
			Tabs = New TabStrip(New List(Of Tab) From {StocktakeAssetTab}, "StocktakeAsset")
			' Runs after the TabStrip exists, with the configuration captured at the start; this
			' is the only place the configuration is used.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		''' <summary>
		''' Has no instance members at all; it exists only so that its type can be handed to the
		''' Grid. Because every property is Shared, the columns are held once for the whole process
		''' rather than per Fields object.
		''' </summary>
		Friend Structure StocktakeAssetGrid_Columns

			''' <summary>
			''' Declared with empty parentheses but otherwise the same as the properties below:
			''' shared, with no backing logic.
			''' </summary>
			Shared Property COLUMN_ISVALID() As GridColumn
			Shared Property COLUMN_HASCHANGED() As GridColumn
			Shared Property COLUMN_ISDELETED() As GridColumn
			Shared Property COLUMN_ERRORFLAG() As GridColumn
			Shared Property COLUMN_ERRORBUTTON() As GridColumn
			Shared Property COLUMN_ERRORTEXT() As GridColumn

			''' <summary>
			''' Each property is Nothing until the Fields constructor assigns it.
			''' </summary>
			Shared Property AssetID As GridColumn
			Shared Property ExpectedStockLocationID As GridColumn
			Shared Property HasNoReSort As GridColumn
			Shared Property HasReSort As GridColumn
			Shared Property IsCurrentUser As GridColumn
			Shared Property IsDispatchPallet As GridColumn
			Shared Property IsExpectedInDispatchPallet As GridColumn
			Shared Property IsNotDispatchPallet As GridColumn
			Shared Property IsNotExpectedInDispatchPallet As GridColumn
			Shared Property IsNotReSortedToDispatchPallet As GridColumn
			Shared Property IsRecent As GridColumn
			Shared Property IsReSortedToDispatchPallet As GridColumn
			Shared Property ReSortStockLocationID As GridColumn
			Shared Property StockLocationID As GridColumn
			Shared Property StocktakeAssetID As GridColumn
			Shared Property StocktakeID As GridColumn
			Shared Property StocktakeStockLocationName As GridColumn
			Shared Property TempStockLocationID As GridColumn
			Shared Property TrafficLightID As GridColumn

			''' <summary>
			''' The order of these declarations follows the groups in the constructor: hidden
			''' columns, location names, a separator with order and asset details, a separator with
			''' who and when, then the right-pinned status and dropdown.
			''' </summary>
			Shared Property AssetSerialNo As GridColumn
			Shared Property ExpectedStockLayerStockLocationFullName As GridColumn
			Shared Property ReSortStockLayerStockLocationFullName As GridColumn
			Shared Property TempStockLocationFullName As GridColumn

			Shared Property PreSeparator134724 As GridColumn
			Shared Property DispatchOrderNo As GridColumn
			Shared Property AssetTypeName As GridColumn
			Shared Property AssetModelName As GridColumn
			Shared Property ConsignmentClientName As GridColumn
			Shared Property CompositeOwnerClientName As GridColumn
			Shared Property ServiceContractName As GridColumn

			Shared Property PreSeparator128201 As GridColumn
			Shared Property AddedByUserInitials As GridColumn
			Shared Property AddedDateTime As GridColumn

			Shared Property PreSeparator128166 As GridColumn
			Shared Property StocktakeItemStatusName As GridColumn

			''' <summary>
			''' Assigned after the five menu items, because it is built from them.
			''' </summary>
			Shared Property GridDropdownButton As GridColumn
		End Structure

	End Class
End Namespace

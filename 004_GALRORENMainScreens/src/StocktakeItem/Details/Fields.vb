' Builds every control of the stocktake item details screen in one constructor: header labels, a
' collapsible filter panel, save, cancel, add and complete buttons, and a grid whose columns live
' in the shared properties of StocktakeItemGrid_Columns. The filter panel has a required warehouse
' stock location combo and four check-box filters. Each control gets its permission settings
' through BaseControl.ControlPermissions: a design permission type, a security group, or in
' production an app-instance restriction. Order matters: the column properties must exist before
' the button columns that refer to check-box columns, and before the grid is created from the
' structure's type. The tab strip comes last so its key handlers can use the stored configuration.
' Because the columns are shared, each new Fields overwrites the column objects seen by every
' instance.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL
Namespace StocktakeItem.Details

	Partial Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' Kept from the constructor argument. In this class it is only read at the end of the
		''' constructor, when the tab strip's custom key handlers are installed.
		''' </summary>
		Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

		''' <summary>
		''' The property initialisers below (AppScreenID, StocktakeFullName, StocktakeID) have
		''' already run when this body starts. _cfg is assigned first because the last step relies
		''' on it.
		''' </summary>
		Public Sub New(ByVal configuration As RalnoRo.WinForms.Base.Configuration)
			_cfg = configuration

			'Header Panel Title Label
			Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .Caption = "Add Stocktake Items"}

			'Header Panel Sub Title Label
			Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow}

			' The caption is read once from the current user's display name and role and joined
			' with " - ". Nothing here refreshes it if the current user changes later. AutoSize is
			' off and the text is aligned to the top right.
			Me.HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = Helpers.StyleHelper.GetFont(8.25F),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}

			' The expanded and collapsed filter labels share the caption, font and colour. Only
			' the collapsed one is drawn with vertical text.
			Me.FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Filters",
				.Font = Helpers.StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White
			}

			Me.FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "Filters",
				.Font = Helpers.StyleHelper.GetFont(14),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = Orientation.Vertical
			}

			' The collapse and expand buttons come as a pair, with "<<" and ">>" captions, for the
			' two states of the filter panel.
			Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
			Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
			Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
			Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}

			' Starts with an empty caption. This constructor never sets any text on it.
			Me.Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Caption = "",
				.Font = Helpers.StyleHelper.GetFont(8, True),
				.ForeColor = Color.FromArgb(255, 247, 91)
			}

			' The labels are cast to BaseControl to reach ControlPermissions, which the tab below
			' accesses without a cast. These labels get the ViewAndEdit design permission type.
			DirectCast(Me.FilterPanelExpandedFilterLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit
			DirectCast(Me.FilterPanelCollapsedFilterLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit
			DirectCast(Me.Filter_ValidationLabel, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			' The tab's Name "StocktakeItem" is the same string passed as the tab strip's second
			' argument at the end of the constructor.
			Me.StocktakeItemTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "StocktakeItem", .Caption = "Stocktake Items"}
			' Puts the tab under the "Stocktake" security group, the same group used by the save
			' and add buttons and by most grid columns.
			Me.StocktakeItemTab.ControlPermissions.SecurityGroup = "Stocktake"

			' Unlike the save button, Cancel is not a data action and gets no security group. Both
			' buttons have DefaultTabStop turned off.
			Me.StocktakeItemCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			Me.StocktakeItemSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			DirectCast(Me.StocktakeItemSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.SecurityGroup = "Stocktake"

			' This button's caption is the same as the "Add Stock Item" button column in the grid.
			' The two are separate controls with separate settings.
			Me.AddStocktakeItemButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Add Stock Item", .Name = "AddStocktakeItem", .Height = 29, .IsDataAction = True}
			DirectCast(Me.AddStocktakeItemButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.SecurityGroup = "Stocktake"

			' This button uses its own "Stocktake Complete" security group. That lets it be
			' permissioned apart from the plain "Stocktake" save and add actions.
			Me.EditStocktakeStockLocation_StockLocationCompleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Complete Warehouse Stoc&k Location", .Name = "EditStocktakeStockLocation_StockLocationComplete", .Height = 29, .IsDataAction = True}
			DirectCast(Me.EditStocktakeStockLocation_StockLocationCompleteButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.SecurityGroup = "Stocktake Complete"

			' The only filter control marked IsRequired. Its label caption ends with "*" to match.
			Me.StocktakeStockLocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "StocktakeStockLocationIDFilterComboBox",
				.IsRequired = True,
				.IsFilter = True,
				.Height = 23
			}
			DirectCast(Me.StocktakeStockLocationIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.StocktakeStockLocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Warehouse Stock Location: *"
			}
			DirectCast(Me.StocktakeStockLocationIDFilterComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			' A free-text filter for the parent handling unit name. It has the same name as the
			' visible ParentHandlingUnitStockLocationName grid column.
			Me.ParentHandlingUnitStockLocationNameFilterTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "ParentHandlingUnitStockLocationNameFilterTextBox",
				.IsFilter = True,
				.Height = 23
			}
			DirectCast(Me.ParentHandlingUnitStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit
			' Only when the app instance is Production is this filter given a ViewOnly
			' app-instance permission type. In other instances the constructor leaves that setting
			' untouched.
			If GALROREN.Common.Helpers.APSV.AppInstance = GALROREN.Common.DAL.Constants.Enums.DBAppInstance.Production Then DirectCast(Me.ParentHandlingUnitStockLocationNameFilterTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.AppInstancePermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly

			Me.ParentHandlingUnitStockLocationNameFilterTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Parent Handling Unit:"
			}
			DirectCast(Me.ParentHandlingUnitStockLocationNameFilterTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			' The four check-box filters follow one pattern: a named CheckBox with IsFilter and
			' height 23, plus a filter label. Their names match the IsRecent, IsCurrentUser,
			' IsAllPending and IsAllNotPending check-box columns of the grid.
			Me.IsRecentFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsRecentFilterCheckBox", .IsFilter = True, .Height = 23}
			DirectCast(Me.IsRecentFilterCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsRecentFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Show Last 10 Items Only?:"
			}
			DirectCast(Me.IsRecentFilterCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsCurrentUserFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsCurrentUserFilterCheckBox", .IsFilter = True, .Height = 23}
			DirectCast(Me.IsCurrentUserFilterCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsCurrentUserFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Show My Items Only?:"
			}
			DirectCast(Me.IsCurrentUserFilterCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			' Pending Only and Not Pending Only are separate check boxes. Nothing in this
			' constructor stops both from being ticked at once.
			Me.IsAllPendingFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAllPendingFilterCheckBox", .IsFilter = True, .Height = 23}
			DirectCast(Me.IsAllPendingFilterCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsAllPendingFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Pending Only?:"
			}
			DirectCast(Me.IsAllPendingFilterCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsAllNotPendingFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAllNotPendingFilterCheckBox", .IsFilter = True, .Height = 23}
			DirectCast(Me.IsAllNotPendingFilterCheckBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			Me.IsAllNotPendingFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Not Pending Only?:"
			}
			DirectCast(Me.IsAllNotPendingFilterCheckBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewAndEdit

			' The six COLUMN_ housekeeping columns use the Inherit permission type and leave the
			' caption and most optional arguments as Nothing.
			StocktakeItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Of the six housekeeping columns, this is the only one that sets the fourth argument
			' (21) and pins to the left. All the others are unpinned.
			StocktakeItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Check-box columns bound to silo fields. CanBeDeleted, IsHandlingUnit and
			' IsNotDeliveryPallet are later passed to the button columns, so they must be assigned
			' before those lines run.
			StocktakeItemGrid_Columns.CanBeDeleted = New GridColumn(Silos.StocktakeItem_FullList.Fields.CANBEDELETED, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The composite ID column is hidden. The same field constant is passed to the grid
			' constructor as its third argument.
			StocktakeItemGrid_Columns.CompositeStocktakeItemID = New GridColumn(Silos.StocktakeItem_FullList.Fields.COMPOSITESTOCKTAKEITEMID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The remaining ID columns are all Hidden. They carry row data but show no caption.
			StocktakeItemGrid_Columns.DispatchPalletStockLocationID = New GridColumn(Silos.StocktakeItem_FullList.Fields.DISPATCHPALLETSTOCKLOCATIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.HandlingUnitStockLocationID = New GridColumn(Silos.StocktakeItem_FullList.Fields.HANDLINGUNITSTOCKLOCATIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsAllNotPending = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISALLNOTPENDING, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsAllPending = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISALLPENDING, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsCurrentUser = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISCURRENTUSER, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsDispatchPallet = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISDISPATCHPALLET, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsHandlingUnit = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISHANDLINGUNIT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsNotDeliveryPallet = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISNOTDELIVERYPALLET, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsRecent = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISRECENT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.IsStockCage = New GridColumn(Silos.StocktakeItem_FullList.Fields.ISSTOCKCAGE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StockCageStockLocationID = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StocktakeID = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKTAKEID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StocktakeItemID = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKTAKEITEMID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StocktakeStockLocationID = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKTAKESTOCKLOCATIONID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.TrafficLightID = New GridColumn(Silos.StocktakeItem_FullList.Fields.TRAFFICLIGHTID, ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Inherit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The visible text columns carry a caption, the ViewOnly permission type and the
			' "Stocktake" group in the fourteenth argument. Each also sets the eleventh argument:
			' 75, 75, 153, 25 and 4 in turn.
			StocktakeItemGrid_Columns.ParentHandlingUnitStockLocationName = New GridColumn(Silos.StocktakeItem_FullList.Fields.PARENTHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Parent Handling Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 75, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StockLocationName = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKLOCATIONNAME, ColumnType.Text, "Stock Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 75, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.ExpectedStockLocationStockLocationFullName = New GridColumn(Silos.StocktakeItem_FullList.Fields.EXPECTEDSTOCKLOCATIONSTOCKLOCATIONFULLNAME, ColumnType.Text, "Expected Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 153, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StockLocationTypeName = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKLOCATIONTYPENAME, ColumnType.Text, "Stock Location Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.AddedByUserInitials = New GridColumn(Silos.StocktakeItem_FullList.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Stocktake By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 4, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Unlike the other text columns, this one sets the fourth argument (140) instead of
			' the eleventh and centres its content. It passes the same .NET custom date format
			' twice: a two-digit day, an abbreviated month name, a four-digit year and 24-hour
			' hours and minutes.
			StocktakeItemGrid_Columns.AddedDateTime = New GridColumn(Silos.StocktakeItem_FullList.Fields.ADDEDDATETIME, ColumnType.Text, "Stocktake Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			' A separator column named by a literal and pinned right. It and every column after it
			' are pinned right, so the separator, the status column and the three buttons form the
			' right-hand block.
			StocktakeItemGrid_Columns.PreSeparator128121 = New GridColumn("PreSeparator128121", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			StocktakeItemGrid_Columns.StocktakeItemStatusName = New GridColumn(Silos.StocktakeItem_FullList.Fields.STOCKTAKEITEMSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The button columns are built last. Their final argument reads a check-box column
			' property at this moment, so if the column were assigned later, Nothing would be
			' passed. This one is given IsHandlingUnit.
			StocktakeItemGrid_Columns.AddStocktakeItemButton = New GridColumn("STOCKTAKEITEMGRID_ADDSTOCKTAKEITEMBUTTON", ColumnType.Button, "Add Stock Item", 108, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ViewAndEdit, False, True, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, StocktakeItemGrid_Columns.IsHandlingUnit)
			' The handling-unit edit button is given IsNotDeliveryPallet. It differs from the
			' other two buttons: its seventh argument is True and eighth is False (the others are
			' the reverse), and its group is "Handling Units" rather than "Stocktake".
			StocktakeItemGrid_Columns.EditStockLocation_HandlingUnitButton = New GridColumn("STOCKTAKEITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ViewAndEdit, True, False, False, False, Nothing, Nothing, Nothing, "Handling Units", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, StocktakeItemGrid_Columns.IsNotDeliveryPallet)
			' The delete button is given CanBeDeleted as its final argument.
			StocktakeItemGrid_Columns.DeleteButton = New GridColumn("STOCKTAKEITEMGRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.ViewAndEdit, False, True, False, False, Nothing, Nothing, Nothing, "Stocktake", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, StocktakeItemGrid_Columns.CanBeDeleted)

			' Created only after every column property is set. The grid receives the column
			' structure only as a type, so the column objects it can reach are the shared ones
			' assigned above. The composite stocktake item ID field is passed alongside it, and
			' "Stocktake" is the grid's group.
			Me.StocktakeItemGrid = New RalnoRo.WinForms.Controls.Grids.Grid("StocktakeItemGrid", GetType(StocktakeItemGrid_Columns), Silos.StocktakeItem_FullList.Fields.COMPOSITESTOCKTAKEITEMID, RalnoRo.WinForms.Security.PermissionType.ViewAndEdit, False, False, True, False, False, False, "Stocktake", False, Nothing, Nothing, Nothing, False, False)
			' A tab strip holding just the one stocktake item tab, named with the same string as
			' that tab.
			Me.Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({Me.StocktakeItemTab}), "StocktakeItem")
			' Needs the configuration stored in _cfg at the start of the constructor, which is why
			' the tab strip is built after that assignment.
			Me.Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		''' <summary>
		''' Set by the property initialiser before the constructor body runs. The constructor never
		''' changes it.
		''' </summary>
		Public Shadows Property AppScreenID As Integer? = 5718

		''' <summary>
		''' Both start as Nothing, and nothing in this class assigns them. They stay unset until
		''' something outside this class sets them.
		''' </summary>
		Public Shadows Property StocktakeFullName As String = Nothing

		Public Shadows Property StocktakeID As Integer? = Nothing
		''' <summary>
		''' Assigned at the end of the constructor, after all the grid's columns are defined.
		''' </summary>
		Public Shadows Property StocktakeItemGrid As RalnoRo.WinForms.Controls.Grids.Grid

		''' <summary>
		''' The properties from here down are filled in by the constructor. None of them is Nothing
		''' once construction finishes.
		''' </summary>
		Public Shadows Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

		Public Shadows Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

		Public Shadows Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

		Public Shadows Property Tabs As Layout.Tabs.TabStrip

		Public Shadows Property StocktakeItemTab As Layout.Tabs.Tab

		''' <summary>
		''' The save and cancel buttons for the stocktake item tab. Only Save is a data action with
		''' a security group.
		''' </summary>
		Public Shadows Property StocktakeItemSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property StocktakeItemCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

		Public Shadows Property AddStocktakeItemButton As RalnoRo.WinForms.Controls.Buttons.Button

		''' <summary>
		''' The complete button is governed by the "Stocktake Complete" group, apart from the other
		''' buttons.
		''' </summary>
		Public Shadows Property EditStocktakeStockLocation_StockLocationCompleteButton As RalnoRo.WinForms.Controls.Buttons.Button
		''' <summary>
		''' Each filter control has a matching _Label property. The constructor creates both and
		''' gives both the ViewAndEdit design permission type.
		''' </summary>
		Public Shadows Property StocktakeStockLocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
		Public Shadows Property StocktakeStockLocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property ParentHandlingUnitStockLocationNameFilterTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
		Public Shadows Property ParentHandlingUnitStockLocationNameFilterTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property IsRecentFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
		Public Shadows Property IsRecentFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property IsCurrentUserFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
		Public Shadows Property IsCurrentUserFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property IsAllPendingFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
		Public Shadows Property IsAllPendingFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
		Public Shadows Property IsAllNotPendingFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
		Public Shadows Property IsAllNotPendingFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label

	End Class

End Namespace

' Builds the controls, permissions and grid layout for a screen where sales order line assets wait
' for a repatriation decision. It has header labels, a collapsible filter panel with four filter
' combo boxes, a main tab with Save, Cancel, Apply-All and Review buttons, decision-entry controls
' and an editable grid. All controls are created by property initializers. The constructor then
' sets permissions on them, fills the shared Grid_Columns definitions, and only after that builds
' Grid from the Grid_Columns type and the TabStrip from MainTab. Grid_Save_ToolButtons lets other
' code switch Save and Cancel on or off without changing their design permissions.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Security
Imports GALROREN.Main.Screens.SalesOrderLine_RepatAssetDecisionInProgress.AlertDashboard
Imports RalnoRo.WinForms.Controls.Calendars

Imports GALROREN.Common.Helpers
Imports System.Drawing
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

	''' <summary>
	''' Each control is a public auto-property with an initializer, so callers reach controls by
	''' property name through this class. The constructor only layers permissions and grid setup on
	''' top of them.
	''' </summary>
	Public Class Fields : Implements IFields

		''' <summary>
		''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers.
		''' </summary>
		Dim _cfg As Configuration

		''' <summary>
		''' In VB the property initializers run before this body, so every control used here already
		''' exists. The order inside the body matters: the Grid_Columns properties must be filled
		''' before Grid is built from that type, and MainTab must exist before the TabStrip wraps
		''' it.
		''' </summary>
		Sub New(configuration As Configuration)
			_cfg = configuration

			' The filter-panel labels and validation label get an Editable design permission but
			' no security group, unlike the data controls below.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable

			' The same "Asset Repatriation" group string is repeated on every secured control and
			' grid column, so renaming the group means changing each occurrence.
			MainTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' Only Save, Review and Apply-All get the security group here; MainCancelButton has
			' none in this constructor.
			MainSaveButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
			ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.SecurityGroup = "Asset Repatriation"
			Main_ApplyAllButton.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' The filter combo boxes and their labels stay Editable and carry no security group,
			' so filtering is not tied to the group that guards the data controls.
			ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable
			AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable
			AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable
			RepatAssetActionTextIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			RepatAssetActionTextIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

			' The owner name is display-only: design permission ReadOnly while still under the
			' security group.
			ClientNameTextBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
			ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' The two invoice combo boxes keep an Editable design permission and layer a separate
			' app-instance permission on top when needed.
			ClientInvoiceGroupTypeIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
			ClientInvoiceGroupTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			' On the Secondary database instance the invoice-requirement combo becomes read-only
			' through AppInstancePermissionType. DesignPermissionType stays Editable, so the
			' read-only state comes only from the instance setting. The label is left unchanged.
			If APSV.AppInstance = Enums.DBAppInstance.Secondary Then
				ClientInvoiceGroupTypeIDComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
			End If
			ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

			ClientInvoiceGroupIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
			ClientInvoiceGroupIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			' Same Secondary-instance rule as above, applied to the invoice group combo.
			If APSV.AppInstance = Enums.DBAppInstance.Secondary Then
				ClientInvoiceGroupIDComboBox.ControlPermissions.AppInstancePermissionType = PermissionType.ReadOnly
			End If
			ClientInvoiceGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' The decision combo is the only one marked IsRequired (see its declaration), and its
			' label caption ends in "*" to match.
			RepatAssetDecisionIDComboBox.ControlPermissions.SecurityGroup = "Asset Repatriation"
			RepatAssetDecisionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
			RepatAssetDecisionIDComboBox_Label.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' The six COLUMN_* entries are hidden text columns named by literal strings rather
			' than list-field constants. They carry per-row state for the grid, not data from
			' SalesOrderLine_RepatAssetDecisionInProgressList.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Unlike its siblings, the error-button column is pinned Left and gets 21 in the
			' fourth argument. The fourth argument is set only for a few columns: 21 here, 5 on
			' the separators, 60 on IsSelected and 108 on the button.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden ID columns use Integer type and take their names from the list's Fields
			' constants. This way each row carries these keys even though the user never sees
			' them.
			Grid_Columns.AssetModelID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMODELID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETTYPEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ConsignmentClientID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.CONSIGNMENTCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OwnerClientID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.OWNERCLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' RepatAssetActionText is kept hidden in full. The visible column further down is
			' ShortRepatAssetActionText.
			Grid_Columns.RepatAssetActionText = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.REPATASSETACTIONTEXT, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.RepatAssetActionTextID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.REPATASSETACTIONTEXTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' SALESORDERLINEID is also the key field passed to the Grid constructor, so this
			' hidden column identifies each row.
			Grid_Columns.SalesOrderLineID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SALESORDERLINEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SuggestedServiceContractID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SUGGESTEDSERVICECONTRACTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Serial No is pinned Left next to PostSeparator125080, forming the left-fixed group.
			' Visible read-only columns carry a number in the eleventh argument (25, 40, 50 or
			' 103) and the security group in the fourteenth.
			Grid_Columns.AssetSerialNo = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Separator columns use literal names with numeric suffixes and ColumnType.Separator,
			' with 5 in the fourth argument. Their pin position decides which group they border.
			Grid_Columns.PostSeparator125080 = New GridColumn("PostSeparator125080", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETTYPENAME, ColumnType.Text, "Asset Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AssetModelName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ManufacturerName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.BadgeClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.BADGECLIENTNAME, ColumnType.Text, "Badge", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LabelClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.LABELCLIENTNAME, ColumnType.Text, "Label", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The vbCrLf inside the caption splits the header text over two lines; the same is
			' done for the two "Current" columns.
			Grid_Columns.AssetMatchTypeName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 40, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ConsignmentClientName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Current" & vbCrLf & "Consignment Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ServiceContractName = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Current" & vbCrLf & "Service Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' PreSeparator125092 is unpinned and sets off the read-only action-text column from
			' the contract columns before it.
			Grid_Columns.PreSeparator125092 = New GridColumn("PreSeparator125092", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ShortRepatAssetActionText = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SHORTREPATASSETACTIONTEXT, ColumnType.Text, "Action Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' From this separator on, every column is pinned Right. The three after it (Service
			' Contract, Selected?, Action Text button) are the only Editable columns, so the
			' user's inputs stay fixed at the right edge while the read-only columns scroll.
			Grid_Columns.PreSeparator125091 = New GridColumn("PreSeparator125091", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A ComboBox column: the twentieth and twenty-first arguments name the
			' ServiceContract_SimpleList fields used as value (SERVICECONTRACTID) and display text
			' (SERVICECONTRACTNAMEWITHDEFAULT).
			Grid_Columns.ServiceContractID = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SERVICECONTRACTID, ColumnType.ComboBox, "Service Contract", Nothing, PinnedColumnPosition.Right, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT, Nothing, Nothing, Nothing, Nothing)
			' A checkbox column, centred with MiddleCenter, unlike the MiddleLeft used by every
			' other column.
			Grid_Columns.IsSelected = New GridColumn(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, PinnedColumnPosition.Right, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' A button column not bound to any list field, hence the literal
			' "GRID_VIEWACTIONTEXTBUTTON" name. It is the only column whose seventh argument is
			' True.
			Grid_Columns.ViewActionTextButton = New GridColumn("GRID_VIEWACTIONTEXTBUTTON", ColumnType.Button, "Action Text >>", 108, PinnedColumnPosition.Right, PermissionType.Editable, True, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The grid reads its columns from GetType(Grid_Columns), so the shared properties
			' above must already be assigned. SALESORDERLINEID is given as the row key, and the
			' grid falls under the same security group as the other controls.
			Grid = New Grid("Grid", GetType(Grid_Columns), SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SALESORDERLINEID, PermissionType.Editable, False, False, False, False, False, False, "Asset Repatriation", False, Nothing, Nothing, Nothing, False, False)

			' The strip holds just MainTab. The second argument "Main" equals MainTab.Name.
			Tabs = New TabStrip(New List(Of Tab)({MainTab}), "Main")
			' Uses the configuration stored in _cfg, which is the field's only use in this class.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Enables or disables the buttons that save or cancel the grid's edits (Save and Cancel); the
		''' next permission refresh sets them again from the screen's state.
		''' </summary>
		Friend Sub Grid_Save_ToolButtons(isEnabled As Boolean)
			' The enum is fully qualified because VB names are case-insensitive, so the local
			' permissionType would otherwise hide the PermissionType type name inside its own
			' initializer.
			Dim permissionType = If(isEnabled, RalnoRo.WinForms.Security.PermissionType.Enabled, RalnoRo.WinForms.Security.PermissionType.Disabled)
			' Each button first gets the modal permission and then ApplyPermissionType, so the new
			' state takes effect straight away rather than waiting for the next refresh.
			For Each button In {MainSaveButton, MainCancelButton}
				button.ControlPermissions.ModalPermissionType = permissionType
				button.ControlPermissions.ApplyPermissionType()
			Next
		End Sub
		''' <summary>
		''' Header title: white 14-point text with a fixed caption.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With
		{
		  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
		  .ForeColor = System.Drawing.Color.White,
		  .Caption = "Repat Assets (Decision)"
		}

		''' <summary>
		''' The subtitle has no caption here, so it shows empty until other code assigns one.
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With
	  {
		.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
		.ForeColor = System.Drawing.Color.Yellow
	  }

		''' <summary>
		''' The caption is built once, when Fields is constructed, from the current user's display
		''' name and role joined by " - ". It does not follow later changes to WFSV.CurrentUser.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With
		{
		  .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
		  .AutoSize = False,
		  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
		  .ForeColor = Color.White,
		  .TextAlignment = System.Drawing.ContentAlignment.TopRight
		}

#Region " Filter Panel "

		''' <summary>
		''' The expanded and collapsed filter labels share caption and style. Only the collapsed one
		''' uses vertical text, to fit the narrow collapsed panel.
		''' </summary>
		Public Property FilterPanelExpandedFilterLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
		Public Property FilterPanelCollapsedFilterLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

		''' <summary>
		''' "&lt;&lt;" collapses and "&gt;&gt;" expands the filter panel. All filter-panel buttons
		''' share a height of 29.
		''' </summary>
		Public Property FilterPanelCollapseButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
		Public Property FilterPanelExpandButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
		''' <summary>
		''' The ampersand in "&amp;Filter" and "C&amp;lear" sits before the caption's access-key
		''' letter.
		''' </summary>
		Public Property FilterPanelFilterButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
		Public Property FilterPanelClearButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}

		''' <summary>
		''' Starts with an empty caption, so nothing shows until a validation message is written
		''' into it. Bold 8-point text in the RGB colour given.
		''' </summary>
		Public Property Filter_ValidationLabel As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

		''' <summary>
		''' A nullable screen identifier with a fixed preset value.
		''' </summary>
		Public Property AppScreenID As Integer? = 5594

#End Region

#Region " Tabs "

		''' <summary>
		''' Nothing until the constructor builds the TabStrip around MainTab.
		''' </summary>
		Public Property Tabs As TabStrip
		''' <summary>
		''' Name "Main" must match the tab name passed to the TabStrip constructor.
		''' </summary>
		Public Property MainTab As Tab = New Tab() With {.Name = "Main", .Caption = "Main Details"}

#End Region

#Region " Main Tab "

		''' <summary>
		''' Save and Cancel both have DefaultTabStop False. Save is marked IsDataAction, while
		''' Cancel leaves that setting unset.
		''' </summary>
		Public Property MainCancelButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
		Public Property MainSaveButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

		''' <summary>
		''' Review is explicitly not a data action, while Apply-All (height 23, smaller than the
		''' other buttons) is one.
		''' </summary>
		Public Property ViewSalesOrderLine_RepatAssetDecisionReviewButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Repat Decision Re&view >>", .Name = "ViewSalesOrderLine_RepatAssetDecisionReview", .Height = 29, .IsDataAction = False}
		Public Property Main_ApplyAllButton As Button = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "&Apply Decision to All Asset(s)", .Name = "ApplyAll", .Height = 23, .IsDataAction = True}

#Region " Filter "
		''' <summary>
		''' Each filter combo is flagged IsFilter, and its label IsFilterLabel with white text,
		''' pairing them by the "_Label" suffix.
		''' </summary>
		Public Property ConsignmentClientIDFilterComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ConsignmentClientIDFilterComboBox", .IsFilter = True, .Height = 23}
		Public Property ConsignmentClientIDFilterComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Consignment Client:"}
		Public Property AssetTypeIDFilterComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
		Public Property AssetTypeIDFilterComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Asset Type:"}
		Public Property AssetModelIDFilterComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "AssetModelIDFilterComboBox", .IsFilter = True, .Height = 23}
		Public Property AssetModelIDFilterComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Model:"}
		Public Property RepatAssetActionTextIDFilterComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "RepatAssetActionTextIDFilterComboBox", .IsFilter = True, .Height = 23}
		Public Property RepatAssetActionTextIDFilterComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Action Text:"}

#End Region

		''' <summary>
		''' Plain nullable values, all Nothing at start and never set in this class. Other code
		''' fills them to carry the current selection between steps.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property OwnerClientID As Integer? = Nothing
		Public Property AssetModelID As Integer? = Nothing
		Public Property AssetTypeID As Integer? = Nothing
		Public Property ConsignmentClientID As Integer? = Nothing
		Public Property PrevRepatAssetDecisionID As Integer? = Nothing
		Public Property RepatAssetActionTextID As Integer? = Nothing
		''' <summary>
		''' Boolean? gives three states; Nothing means not yet known.
		''' </summary>
		Public Property IsInvoiceGroup As Boolean? = Nothing

		Public Property ClientNameTextBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Owner:"}
		''' <summary>
		''' Read-only by the constructor's design permission, so it only displays the owner name.
		''' </summary>
		Public Property ClientNameTextBox As NonMaskedTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ClientNameTextBox", .Height = 23}

		Public Property ClientInvoiceGroupTypeIDComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Invoice Requirement:"}
		''' <summary>
		''' Both invoice combo boxes become read-only on the Secondary app instance (see
		''' constructor).
		''' </summary>
		Public Property ClientInvoiceGroupTypeIDComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientInvoiceGroupTypeIDComboBox", .Height = 23}
		Public Property ClientInvoiceGroupIDComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Invoice Group:"}
		Public Property ClientInvoiceGroupIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "ClientInvoiceGroupIDComboBox", .Height = 23}

		Public Property RepatAssetDecisionIDComboBox_Label As Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Repat Decision: *"}
		''' <summary>
		''' IsRequired marks the decision as mandatory before saving, matching the "*" in its label.
		''' </summary>
		Public Property RepatAssetDecisionIDComboBox As ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "RepatAssetDecisionIDComboBox", .IsRequired = True, .Height = 23}

#End Region

#Region " Grid "

		''' <summary>
		''' Assigned in the constructor after all Grid_Columns entries exist.
		''' </summary>
		Public Property Grid As Grid

		''' <summary>
		''' A structure with only Shared properties, used as a column registry that Grid reads
		''' through GetType. Being Shared, the definitions are common to all Fields instances, and
		''' each new Fields overwrites them.
		''' </summary>
		Friend Structure Grid_Columns
			''' <summary>
			''' The six COLUMN_* entries are hidden bookkeeping columns that do not come from the
			''' list's fields.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn

			Public Shared Property COLUMN_HASCHANGED As GridColumn

			Public Shared Property COLUMN_ISDELETED As GridColumn

			Public Shared Property COLUMN_ERRORFLAG As GridColumn

			Public Shared Property COLUMN_ERRORBUTTON As GridColumn

			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' The hidden ID and full-text columns, filled from list-field constants in the
			''' constructor.
			''' </summary>
			Public Shared Property AssetModelID As GridColumn

			Public Shared Property AssetTypeID As GridColumn

			Public Shared Property ConsignmentClientID As GridColumn

			Public Shared Property OwnerClientID As GridColumn

			Public Shared Property RepatAssetActionText As GridColumn

			Public Shared Property RepatAssetActionTextID As GridColumn

			Public Shared Property SalesOrderLineID As GridColumn

			Public Shared Property SuggestedServiceContractID As GridColumn

			''' <summary>
			''' The first visible column, pinned Left.
			''' </summary>
			Public Shared Property AssetSerialNo As GridColumn

			''' <summary>
			''' Separator between the left-pinned serial number and the scrolling read-only columns.
			''' </summary>
			Public Shared Property PostSeparator125080 As GridColumn

			Public Shared Property AssetTypeName As GridColumn

			Public Shared Property AssetModelName As GridColumn

			Public Shared Property ManufacturerName As GridColumn

			Public Shared Property BadgeClientName As GridColumn

			Public Shared Property LabelClientName As GridColumn

			Public Shared Property AssetMatchTypeName As GridColumn

			Public Shared Property ConsignmentClientName As GridColumn

			Public Shared Property ServiceContractName As GridColumn

			''' <summary>
			''' Unpinned separator before the action-text column.
			''' </summary>
			Public Shared Property PreSeparator125092 As GridColumn

			Public Shared Property ShortRepatAssetActionText As GridColumn

			''' <summary>
			''' Right-pinned separator that opens the editable right-hand group.
			''' </summary>
			Public Shared Property PreSeparator125091 As GridColumn

			''' <summary>
			''' The editable service-contract combo column, whose values and display names come from
			''' ServiceContract_SimpleList.
			''' </summary>
			Public Shared Property ServiceContractID As GridColumn

			Public Shared Property IsSelected As GridColumn

			''' <summary>
			''' Unbound button column; its name does not come from the list's fields.
			''' </summary>
			Public Shared Property ViewActionTextButton As GridColumn
		End Structure
#End Region
	End Class
End Namespace

' Builds, in one constructor, the controls that the repatriation summary list screen exposes
' through IFields: three header labels, four permission-tagged action buttons, a single-tab strip,
' and a grid whose column definitions are stored in the shared properties of the nested
' Grid_Columns structure. The steps run in a fixed order. The hidden flag columns are created
' first, the dropdown menu items then take those columns as their last argument, the dropdown
' column wraps the items, and only then is the grid built from GetType(Grid_Columns). Because the
' column properties are Shared, each new instance replaces the column objects left by the previous
' one.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_RepatSummary.List
	''' <summary>
	''' Holds ready-made controls as public properties so code that consumes IFields can place them.
	''' Nothing in this class lays them out or loads data.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration passed to the constructor. Its only read in this class is the custom key
		''' handler set-up for the tab strip at the end of construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Label

		''' <summary>
		''' The subtitle label gets a font and a yellow colour here but no caption.
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As Label

		''' <summary>
		''' Filled once, from the current user, during construction.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label

		''' <summary>
		''' Nullable screen identifier with an initial value. Being Integer?, it can also be set to
		''' Nothing by callers.
		''' </summary>
		Public Property AppScreenID As Integer? = 5590

		''' <summary>
		''' Holds only GridTab and is built last in the constructor.
		''' </summary>
		Public Property Tabs As TabStrip

		Public Property GridTab As Tab

		''' <summary>
		''' Each button property is assigned from a local once its caption, name, height and
		''' data-action flag are set. The security group is then applied through the property, which
		''' refers to the same object.
		''' </summary>
		Public Property RepatAssetSuggestedOwnerEmailer_AllClientsButton As Button

		Public Property EmailAllOwnersButton As Button

		Public Property AddRepatAssetActionButton As Button

		Public Property ViewContact_RepatAssetAllOwnerRecipientButton As Button

		''' <summary>
		''' Built only after every Grid_Columns shared property has been assigned.
		''' </summary>
		Public Property Grid As Grid

		Public Sub New(configuration As Configuration)
			' Stored before anything else, although it is only needed by Tabs.UseCustomKeyHandlers
			' at the very end.
			_cfg = configuration

			' StyleHelper.GetFont is called with the same two False flags for all three labels;
			' only the size varies (14, 12 and 8.25 points).
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14.0F, False, False),
				.ForeColor = Color.White,
				.Caption = "Repat Assets"
			}

			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12.0F, False, False),
				.ForeColor = Color.Yellow
			}

			' The caption is computed once, so it reflects the user at construction time. VB's &
			' operator turns a Nothing DisplayName or UserRole into empty text, so display name X
			' with role Y shows "X - Y", and a missing role gives "X - ". AutoSize False with
			' TopRight alignment keeps the text inside the label's own bounds, anchored to its
			' upper right corner.
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}

			' The name "Grid" is repeated as the second argument of the TabStrip constructor
			' below, so the two must change together.
			GridTab = New Tab With {.Name = "Grid", .Caption = "Repat Assets"}
			' The tab uses the same security group as most of the buttons and columns.
			GridTab.ControlPermissions.SecurityGroup = "Asset Repatriation"

			' The caption's & follows the WinForms access-key convention, marking "n" here; the
			' other buttons mark "d", "F" and "L".
			Dim allClientsButton As New Button With {
				.Caption = "Email All Suggested Ow&ners",
				.Name = "RepatAssetSuggestedOwnerEmailer_AllClients"
			}
			' Height and ControlPermissions are reached through a cast to BaseControl. All four
			' buttons get the same height of 29.
			DirectCast(allClientsButton, BaseControl).Height = 29
			' Three of the four buttons are flagged as data actions.
			allClientsButton.IsDataAction = True
			RepatAssetSuggestedOwnerEmailer_AllClientsButton = allClientsButton
			' The security group is set through the property after assignment. Since the property
			' and the local refer to the same control object, the setting applies to both.
			DirectCast(RepatAssetSuggestedOwnerEmailer_AllClientsButton, BaseControl).ControlPermissions.SecurityGroup = "Asset Repatriation"

			Dim emailOwnersButton As New Button With {
				.Caption = "Email In&dustry List",
				.Name = "EmailAllOwners"
			}
			DirectCast(emailOwnersButton, BaseControl).Height = 29
			emailOwnersButton.IsDataAction = True
			EmailAllOwnersButton = emailOwnersButton
			DirectCast(EmailAllOwnersButton, BaseControl).ControlPermissions.SecurityGroup = "Asset Repatriation"

			Dim addActionButton As New Button With {
				.Caption = "Import Repat Action &File >>",
				.Name = "AddRepatAssetAction"
			}
			DirectCast(addActionButton, BaseControl).Height = 29
			addActionButton.IsDataAction = True
			AddRepatAssetActionButton = addActionButton
			DirectCast(AddRepatAssetActionButton, BaseControl).ControlPermissions.SecurityGroup = "Asset Repatriation"

			Dim recipientButton As New Button With {
				.Caption = "Industry &List Recipients >>",
				.Name = "ViewContact_RepatAssetAllOwnerRecipient"
			}
			DirectCast(recipientButton, BaseControl).Height = 29
			' This is the only button with IsDataAction set to False.
			recipientButton.IsDataAction = False
			ViewContact_RepatAssetAllOwnerRecipientButton = recipientButton
			' This is the only button gated by "Client Contacts" rather than "Asset Repatriation".
			DirectCast(ViewContact_RepatAssetAllOwnerRecipientButton, BaseControl).ControlPermissions.SecurityGroup =
				"Client Contacts"

			' The six COLUMN_* columns use literal names instead of
			' SalesOrderLine_RepatSummaryList.Fields constants, and all are PermissionType.Hidden.
			' Their positional arguments are identical except for COLUMN_ERRORBUTTON.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Differs from its neighbours only by the 21 in the fourth position and
			' PinnedColumnPosition.Left.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden columns from here on take their names from
			' SalesOrderLine_RepatSummaryList.Fields. The same COMPOSITEOWNERCLIENTID constant is
			' passed to the Grid constructor below, which ties this column and that argument to
			' one name.
			Grid_Columns.CompositeOwnerClientID = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The hidden CheckBox columns from here through IsNotIndustryList are never shown.
			' Each one is passed as the last argument of at least one dropdown menu item, so they
			' must exist before those items are created. On a first construction the properties
			' would otherwise still be Nothing.
			Grid_Columns.HasDispatchAndDestruction = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASDISPATCHANDDESTRUCTION, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasNoUndoRepatAssetActionImportInProgress = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASNOUNDOREPATASSETACTIONIMPORTINPROGRESS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasOwnerDecisionInProgress = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASOWNERDECISIONINPROGRESS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasOwnerImportInProgress = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASOWNERIMPORTINPROGRESS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasSuggestedOwnerEmailNotSent = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASSUGGESTEDOWNEREMAILNOTSENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasUndoRepatAssetActionImportInProgress = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.HASUNDOREPATASSETACTIONIMPORTINPROGRESS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsImportable = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.ISIMPORTABLE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNotIndustryList = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.ISNOTINDUSTRYLIST, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Hidden and, unlike the checkbox flags, not referenced by any menu item in this
			' class.
			Grid_Columns.RepatAssetActionID = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.REPATASSETACTIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The header text is split over two lines by vbCrLf. This is the only visible text
			' column, and the only one with 50 in the eleventh position and no value in the
			' fourth.
			Grid_Columns.CompositeOwnerClientName = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, 50, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The count columns share a pattern: ColumnType.Number, right alignment,
			' ColumnSummaryType.Sum and the "n0" format. In .NET, "n0" renders a whole number with
			' group separators and no decimals, so 12345 displays as "12,345" under an English
			' culture and 12.4 rounds to "12".
			Grid_Columns.RepatAssetPendingCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.REPATASSETPENDINGCOUNT, ColumnType.Number, "Total Repat" & vbCrLf & "Assets Pending", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Separator columns carry no data field. They split the count columns into groups: the
			' pending total, suggested-owner emails, industry-list emails, imports and decisions
			' in progress, and dispatch and destruction.
			Grid_Columns.PostSeparator124961 = New GridColumn("PostSeparator124961", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Suggested-owner email counts in three states: not sent, sent and notification
			' expired.
			Grid_Columns.SuggestedOwnerEmailNotSentCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.SUGGESTEDOWNEREMAILNOTSENTCOUNT, ColumnType.Number, "Suggested Owner" & vbCrLf & "Email Not Sent", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.SuggestedOwnerEmailSentCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.SUGGESTEDOWNEREMAILSENTCOUNT, ColumnType.Number, "Suggested Owner" & vbCrLf & "Email Sent", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.SuggestedOwnerNotificationExpiredCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.SUGGESTEDOWNERNOTIFICATIONEXPIREDCOUNT, ColumnType.Number, "Suggested Owner" & vbCrLf & "Notification Expired", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.PostSeparator125042 = New GridColumn("PostSeparator125042", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The same three states, counted for the industry-list email.
			Grid_Columns.AllOwnersEmailNotSentCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.ALLOWNERSEMAILNOTSENTCOUNT, ColumnType.Number, "Industry Email" & vbCrLf & "Not Sent", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.AllOwnersEmailSentCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.ALLOWNERSEMAILSENTCOUNT, ColumnType.Number, "Industry Email" & vbCrLf & "Sent", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.AllOwnersNotificationExpiredCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.ALLOWNERSNOTIFICATIONEXPIREDCOUNT, ColumnType.Number, "Industry Email" & vbCrLf & "Notification Expired", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.PostSeparator125069 = New GridColumn("PostSeparator125069", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' In-progress counts for owner imports and owner decisions.
			Grid_Columns.OwnerImportInProgressCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.OWNERIMPORTINPROGRESSCOUNT, ColumnType.Number, "Owner Import" & vbCrLf & "In Progress", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.OwnerDecisionInProgressCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.OWNERDECISIONINPROGRESSCOUNT, ColumnType.Number, "Owner Decision" & vbCrLf & "In Progress", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.PreSeparator125098 = New GridColumn("PreSeparator125098", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The dispatch and destruction counts close the visible column set before the dropdown
			' column.
			Grid_Columns.DispatchRequiredCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.DISPATCHREQUIREDCOUNT, ColumnType.Number, "Dispatch" & vbCrLf & "Required", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.ApprovedForDispatchCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.APPROVEDFORDISPATCHCOUNT, ColumnType.Number, "Dispatch" & vbCrLf & "Approved", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Asset Repatriation", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' This is the only count column gated by "Destruction Approval" instead of "Asset
			' Repatriation".
			Grid_Columns.ApprovedForDestructionCount = New GridColumn(SalesOrderLine_RepatSummaryList.Fields.APPROVEDFORDESTRUCTIONCOUNT, ColumnType.Number, "Destruction" & vbCrLf & "Approved", 60, PinnedColumnPosition.None, PermissionType.ViewOnly,
				False, False, False, False, Nothing, Nothing, Nothing, "Destruction Approval", ColumnSummaryType.Sum, "n0",
				False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			' Each menu item names "GridDropdownButton" as its column and takes one hidden
			' checkbox column as its last argument. This item is the only one with True in the
			' second boolean position.
			Dim suggestedOwnerEmailerItem As New DropDownButtonMenuItem("GRID_REPATASSETSUGGESTEDOWNEREMAILERBUTTON", "Email Suggested Owner", Nothing, "GridDropdownButton", "Asset Repatriation",
				False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasSuggestedOwnerEmailNotSent)
			' Tied to IsImportable, which is referenced by no other item.
			Dim actionFileImportItem As New DropDownButtonMenuItem("GRID_EDITREPATASSETFILEIMPORTBUTTON", "Import Repat Assets Action File", Nothing, "GridDropdownButton", "Asset Repatriation",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsImportable)
			Dim actionImportItem As New DropDownButtonMenuItem("GRID_EDITREPATASSETACTIONIMPORTBUTTON", "View Repat Assets Action Import >>", Nothing, "GridDropdownButton", "Asset Repatriation",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasOwnerImportInProgress)
			' This item and updateOwnerClientItem both take HasOwnerDecisionInProgress.
			Dim decisionInProgressItem As New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_REPATASSETDECISIONINPROGRESSBUTTON", "Repat Assets (Decision) >>", Nothing, "GridDropdownButton", "Asset Repatriation",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasOwnerDecisionInProgress)
			Dim dispatchDestructionItem As New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_REPATASSETDISPATCHDESTRUCTIONBUTTON", "Repat Assets (Dispatch and Destruction) >>", Nothing, "GridDropdownButton", "Asset Repatriation",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasDispatchAndDestruction)
			' This is the only item with True in the first boolean position. It shares
			' IsNotIndustryList with editClientItem, which is gated by "Clients" instead.
			Dim repatBreakdownItem As New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_REPATBREAKDOWNBUTTON", "Repat Asset Breakdown >>", Nothing, "GridDropdownButton", "Asset Repatriation",
				True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotIndustryList)
			Dim editClientItem As New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Owner Details >>", Nothing, "GridDropdownButton", "Clients",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsNotIndustryList)
			' The two undo items share their own security group. They are tied to the two
			' opposite-named undo flags, HasNoUndoRepatAssetActionImportInProgress and
			' HasUndoRepatAssetActionImportInProgress.
			Dim undoActionFileImportItem As New DropDownButtonMenuItem("GRID_EDITEXCELIMPORT_UNDOREPATASSETACTIONBUTTON", "Import Undo Repat Assets Action File", Nothing, "GridDropdownButton", "Repat Asset Action Decison Undo",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasNoUndoRepatAssetActionImportInProgress)
			Dim undoActionImportItem As New DropDownButtonMenuItem("GRID_EDITUNDOREPATASSETACTIONIMPORTBUTTON", "View Undo Repat Assets Action Import >>", Nothing, "GridDropdownButton", "Repat Asset Action Decison Undo",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasUndoRepatAssetActionImportInProgress)
			' Gated by its own "Asset Repatriation Change Owner" group rather than the group used
			' by the decision item with the same flag.
			Dim updateOwnerClientItem As New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_UPDATEOWNERCLIENTBUTTON", "Change Repat Owner (Decision In Progress) >>", Nothing, "GridDropdownButton", "Asset Repatriation Change Owner",
				False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasOwnerDecisionInProgress)

			' The column name "GridDropdownButton" must match the name each menu item passes, and
			' the items appear in the order listed. Unlike the view-only count columns, this
			' column is pinned right, uses PermissionType.FullAccess and is gated by "Universal
			' Full Access".
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "Related Actions >>", 118, PinnedColumnPosition.Right, PermissionType.FullAccess,
				False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing,
				False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
				New List(Of DropDownButtonMenuItem) From {
					suggestedOwnerEmailerItem,
					actionFileImportItem,
					actionImportItem,
					decisionInProgressItem,
					dispatchDestructionItem,
					repatBreakdownItem,
					editClientItem,
					undoActionFileImportItem,
					undoActionImportItem,
					updateOwnerClientItem
				},
				Nothing, Nothing, Nothing)

			' The grid receives the Grid_Columns type rather than the column objects, so every
			' shared property must already be assigned before this call. It also gets the
			' COMPOSITEOWNERCLIENTID field name and the "Asset Repatriation" group.
			Grid = New Grid("Grid",
				GetType(Grid_Columns),
				SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTID,
				PermissionType.FullAccess,
				False,
				False,
				False,
				False,
				False,
				False,
				"Asset Repatriation",
				False,
				Nothing,
				Nothing,
				Nothing,
				False,
				False)

			' The list holds only GridTab, and "Grid" repeats GridTab.Name.
			Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
			' The single use of the stored configuration. It runs only after the tab strip exists.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Holds only Shared column properties and has no instance members, so the grid reaches its
		''' definitions through the type. Every Fields instance writes to this same set.
		''' </summary>
		Friend Structure Grid_Columns
			''' <summary>
			''' The declaration order here matches the order in which the constructor creates the
			''' columns.
			''' </summary>
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property CompositeOwnerClientID As GridColumn
			Public Shared Property HasDispatchAndDestruction As GridColumn
			Public Shared Property HasNoUndoRepatAssetActionImportInProgress As GridColumn
			Public Shared Property HasOwnerDecisionInProgress As GridColumn
			Public Shared Property HasOwnerImportInProgress As GridColumn
			Public Shared Property HasSuggestedOwnerEmailNotSent As GridColumn
			Public Shared Property HasUndoRepatAssetActionImportInProgress As GridColumn
			Public Shared Property IsImportable As GridColumn
			Public Shared Property IsNotIndustryList As GridColumn
			Public Shared Property RepatAssetActionID As GridColumn
			Public Shared Property CompositeOwnerClientName As GridColumn
			Public Shared Property RepatAssetPendingCount As GridColumn
			''' <summary>
			''' Separator properties sit among the count properties in the same positions they take
			''' in the constructor.
			''' </summary>
			Public Shared Property PostSeparator124961 As GridColumn
			Public Shared Property SuggestedOwnerEmailNotSentCount As GridColumn
			Public Shared Property SuggestedOwnerEmailSentCount As GridColumn
			Public Shared Property SuggestedOwnerNotificationExpiredCount As GridColumn
			Public Shared Property PostSeparator125042 As GridColumn
			Public Shared Property AllOwnersEmailNotSentCount As GridColumn
			Public Shared Property AllOwnersEmailSentCount As GridColumn
			Public Shared Property AllOwnersNotificationExpiredCount As GridColumn
			Public Shared Property PostSeparator125069 As GridColumn
			Public Shared Property OwnerImportInProgressCount As GridColumn
			Public Shared Property OwnerDecisionInProgressCount As GridColumn
			Public Shared Property PreSeparator125098 As GridColumn
			Public Shared Property DispatchRequiredCount As GridColumn
			Public Shared Property ApprovedForDispatchCount As GridColumn
			Public Shared Property ApprovedForDestructionCount As GridColumn
			''' <summary>
			''' Assigned last because its menu items read flag columns from this same structure.
			''' </summary>
			Public Shared Property GridDropdownButton As GridColumn
		End Structure
	End Class
End Namespace

' Builds the controls for a list screen that summarises pending foreign assets per consignment
' client: header labels, a single grid tab, an "email all" button and a grid. The constructor
' first creates the labels, tab and button, then fills every shared column property of the nested
' Grid_Columns structure, and only then creates the Grid from that structure's type and wraps the
' tab in a TabStrip. Because the columns are shared properties rather than instance fields, every
' construction reassigns the same column set for the whole application domain. Most elements are
' tied to the "Foreign Asset Handling" security group.
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ForeignAssetPendingSummary.List
''' <summary>
''' Implements IFields by exposing the header labels, tab strip, tab, button and grid as public
''' properties, all assigned once in the constructor.
''' </summary>
Public Class Fields
	Implements IFields

	'Main
	Private ReadOnly _cfg As Configuration
	Public Property HeaderPanelTitleLabel As Label
	Public Property HeaderPanelSubTitleLabel As Label
	Public Property HeaderPanelUserInfoLabel As Label
	''' <summary>
	''' Nullable, so a holder can clear it; nothing here changes it after its initial value.
	''' </summary>
	Public Property AppScreenID As Integer? = 5571

	'Layout
	Public Property Tabs As TabStrip
	Public Property GridTab As Tab

	'Buttons
	Public Property ForeignAssetConsignmentClientEmailer_AllClientsButton As Button

	'Grid
	Public Property Grid As Grid

	Public Sub New(configuration As Configuration)
		_cfg = configuration

		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
			.ForeColor = Color.White,
			.Caption = "Foreign Assets (Pending)"
		}
		' Sets only font and colour and leaves Caption unset, so this label shows nothing until
		' some other code gives it text.
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
			.ForeColor = Color.Yellow
		}
		' The caption is built once, when the constructor runs, from the current user's display
		' name and role; if the current user changes later, this label keeps the old text. With
		' AutoSize off, the label keeps a fixed size, and TopRight puts the text in that box's top
		' right corner.
		HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = $"{RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName} - {RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole}",
			.AutoSize = False,
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25),
			.ForeColor = Color.White,
			.TextAlignment = ContentAlignment.TopRight
		}

		GridTab = New Tab With {
			.Name = "Grid",
			.Caption = "Foreign Assets (Pending)"
		}
		' Ties the tab to the same security group that most of the grid's columns and menu items
		' use.
		GridTab.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

		' IsDataAction is set to True only on this button; it is the one button built here, and it
		' is gated by the same security group as the tab.
		ForeignAssetConsignmentClientEmailer_AllClientsButton = New Button With {
							.Caption = "Em&ail All Consignment Clients",
							.Name = "ForeignAssetConsignmentClientEmailer_AllClients",
							.Height = 29,
							.IsDataAction = True}
		ForeignAssetConsignmentClientEmailer_AllClientsButton.ControlPermissions.SecurityGroup = "Foreign Asset Handling"

		' The six COLUMN_ housekeeping columns are all untitled String columns with
		' PermissionType.None. Only COLUMN_ERRORBUTTON gets a width (21) and is pinned to the
		' left, so it stays in view while the rest of the grid scrolls sideways.
		Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.[String], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.[String], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.[String], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.[String], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.[String], Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.[String], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' Data columns bind to the field-name constants of the matching DAL silo, so a renamed
		' field there renames the binding here. The ID column and the four Boolean flag columns
		' have no caption and PermissionType.None. The flag columns are referenced again below by
		' the dropdown menu items.
		Grid_Columns.ConsignmentClientID = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTID, ColumnType.Int, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.HasConsignmentDecisionInProgress = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.HASCONSIGNMENTDECISIONINPROGRESS, ColumnType.[Boolean], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.HasConsignmentEmailNotSent = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.HASCONSIGNMENTEMAILNOTSENT, ColumnType.[Boolean], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.HasConsignmentImportInProgress = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.HASCONSIGNMENTIMPORTINPROGRESS, ColumnType.[Boolean], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.IsImportable = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.ISIMPORTABLE, ColumnType.[Boolean], Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Apart from the menu column, this is the only column given a String type and a caption.
		' It is read-only and gated by "Foreign Asset Handling", like every count column that
		' follows.
		Grid_Columns.ConsignmentClientName = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTNAME, ColumnType.[String], "Consignment Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Each count column uses the same pattern: Int type, a two-line header split with vbCrLf,
		' width 60, right alignment, the "n0" format and a Sum summary. For example, rows holding
		' 3, 5 and 1200 show as 3, 5 and 1,200 (group separator per culture) and sum to 1,208 in
		' the summary row.
		Grid_Columns.ForeignAssetPendingCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.FOREIGNASSETPENDINGCOUNT, ColumnType.Int, "Total Foreign" & vbCrLf & "Assets (Pending)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

		' A 5-wide read-only Separator column that visually splits the pending total from the four
		' email, import and decision counts after it.
		Grid_Columns.PostSeparator124740 = New GridColumn("PostSeparator124740", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ConsignmentEmailNotSentCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTEMAILNOTSENTCOUNT, ColumnType.Int, "Consignment Email" & vbCrLf & "Not Sent", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
		Grid_Columns.ConsignmentEmailSentCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTEMAILSENTCOUNT, ColumnType.Int, "Consignment Email" & vbCrLf & "Sent", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
		Grid_Columns.ConsignmentImportInProgressCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTIMPORTINPROGRESSCOUNT, ColumnType.Int, "Consignment Import" & vbCrLf & "In Progress", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
		Grid_Columns.ConsignmentDecisionInProgressCount = New GridColumn(GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTDECISIONINPROGRESSCOUNT, ColumnType.Int, "Consignment Decision" & vbCrLf & "In Progress", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Foreign Asset Handling", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

		' The fourth argument of each item, "GridDropdownButton", matches the name of the dropdown
		' column built below. The first four items each pass one of the Boolean flag columns as
		' their last argument, while the breakdown and client items pass Nothing.
		Dim ForeignAssetConsignmentClientEmailer_Button As New DropDownButtonMenuItem("GRID_FOREIGNASSETCONSIGNMENTCLIENTEMAILERBUTTON", "Email Consignment Client", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, True, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasConsignmentEmailNotSent)
		Dim EditExcelImport_ActionFileButton As New DropDownButtonMenuItem("GRID_EDITEXCELIMPORT_FOREIGNASSETACTIONBUTTON", "Import Foreign Assets Action File", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsImportable)
		Dim EditForeignAsset_ActionImportButton As New DropDownButtonMenuItem("GRID_EDITFOREIGNASSETACTIONIMPORTBUTTON", "View Foreign Assets Action Import >>", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasConsignmentImportInProgress)
		Dim DecisionInProgressButton As New DropDownButtonMenuItem("GRID_EDITSALESORDERLINE_FOREIGNASSETDECISIONINPROGRESSBUTTON", "Foreign Assets (Decision) >>", Nothing, "GridDropdownButton", "Foreign Asset Handling", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasConsignmentDecisionInProgress)
		' Unlike its neighbours, this item passes True in the sixth argument and False in the
		' seventh, and it has no flag column.
		Dim ViewBreakdownSummaryButton As New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_FOREIGNASSETPENDINGBREAKDOWNBUTTON", "Foreign Assets (Pending) Breakdown >>", Nothing, "GridDropdownButton", "Foreign Asset Handling", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
		' Gated by the "Clients" security group instead of "Foreign Asset Handling", so access to
		' this item follows different group membership than the other menu items.
		Dim EditClientButton As New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Consignment Client Details >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)

		' A 118-wide DropDown column pinned to the right with PermissionType.Full and the
		' "Universal Full Access" group. Its menu shows the six items in the order listed in the
		' List initialiser.
		Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDown, "Related Actions >>",
				 118,
				 Telerik.WinControls.UI.PinnedColumnPosition.Right,
				 PermissionType.Full,
				 False, False, False, False, Nothing, Nothing, Nothing,
				 "Universal Full Access",
				 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
				 New List(Of DropDownButtonMenuItem) From {ForeignAssetConsignmentClientEmailer_Button, EditExcelImport_ActionFileButton, EditForeignAsset_ActionImportButton, DecisionInProgressButton, ViewBreakdownSummaryButton, EditClientButton},
				 Nothing, Nothing, Nothing
			)

		' Only the type of Grid_Columns is passed, not column instances, so the grid sees whatever
		' the shared properties hold at this moment. That is why this line must come after every
		' column assignment above. The third argument is the same consignment-client-ID field
		' constant bound to the ConsignmentClientID column.
		Grid = New Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.Fields.CONSIGNMENTCLIENTID, PermissionType.Full, False, False, False, False, False, False, "Foreign Asset Handling", False, Nothing, Nothing, Nothing, False, False)

		' The strip holds just GridTab. The "Grid" argument matches that tab's Name.
		Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
		' The only place the stored configuration is used. It runs after the strip exists, because
		' the call is made on that strip.
		Tabs.UseCustomKeyHandlers(_cfg)
	End Sub



	''' <summary>
	''' Holds only Shared properties, so it works as a single application-wide set of column
	''' definitions, not as a value type with per-instance data. Each new Fields overwrites all of
	''' them.
	''' </summary>
	Friend Structure Grid_Columns

		''' <summary>
		''' Housekeeping columns, assigned first in the constructor and all sharing the same
		''' untitled String setup.
		''' </summary>
		Public Shared Property [COLUMN_ISVALID] As GridColumn
		Public Shared Property [COLUMN_HASCHANGED] As GridColumn
		Public Shared Property [COLUMN_ISDELETED] As GridColumn
		Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
		Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
		Public Shared Property [COLUMN_ERRORTEXT] As GridColumn

		''' <summary>
		''' Columns bound to silo fields; the Boolean ones among them also serve as the flag
		''' arguments of the dropdown menu items.
		''' </summary>
		Public Shared Property ConsignmentClientID As GridColumn
		Public Shared Property HasConsignmentDecisionInProgress As GridColumn
		Public Shared Property HasConsignmentEmailNotSent As GridColumn
		Public Shared Property HasConsignmentImportInProgress As GridColumn
		Public Shared Property IsImportable As GridColumn
		Public Shared Property ConsignmentClientName As GridColumn
		Public Shared Property ForeignAssetPendingCount As GridColumn

		''' <summary>
		''' The bracketed name is used as it stands and must match the name string given when the
		''' column is created.
		''' </summary>
		Public Shared Property [PostSeparator124740] As GridColumn
		''' <summary>
		''' Four count columns that follow the separator and all share the Sum / "n0" pattern of
		''' ForeignAssetPendingCount.
		''' </summary>
		Public Shared Property ConsignmentEmailNotSentCount As GridColumn
		Public Shared Property ConsignmentEmailSentCount As GridColumn
		Public Shared Property ConsignmentImportInProgressCount As GridColumn
		Public Shared Property ConsignmentDecisionInProgressCount As GridColumn

		''' <summary>
		''' The menu column whose name each DropDownButtonMenuItem refers to. It is declared last
		''' and also assigned last among the columns.
		''' </summary>
		Public Shared Property GridDropdownButton As GridColumn
	End Structure

End Class
End Namespace

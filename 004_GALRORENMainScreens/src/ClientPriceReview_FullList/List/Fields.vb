' Builds, entirely in its constructor, the controls for a client price-review list screen: header
' labels, a collapsible filter panel with a client combo box, a status combo box and two date
' ranges, and a single tab holding a grid. Each control is created once and stored in a public
' settable property. The grid's columns are kept as shared properties on the nested Grid_Columns
' structure. They are all assigned before the Grid is constructed from that structure's type. The
' tab strip is built last and then handed the configuration object that the constructor receives.
Imports RalnoRo
Imports RalnoRo.WinForms
Imports GALROREN.Common.DAL

Namespace ClientPriceReview_FullList.List
''' <summary>
''' Apart from the constructor, the class holds only properties and the column structure, so every
''' control exists as soon as an instance is created.
''' </summary>
Public Class Fields
Implements Interfaces.IFields


#Region " Screen Configuration "

    ''' <summary>
    ''' Used only at the end of the constructor, where it is passed to Tabs.UseCustomKeyHandlers.
    ''' Being ReadOnly, it cannot be swapped for another configuration after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Order matters in this constructor. _cfg must be stored before the tab strip uses it. The
	''' Grid_Columns properties must be filled before the Grid is built from GetType(Grid_Columns).
	''' Tabs must exist before UseCustomKeyHandlers is called on it.
	''' </summary>
	Public Sub New(configuration As Configuration)
		' AppScreenID is declared nullable, but this constructor always gives it a value, so any
		' instance built here never leaves it Nothing.
		AppScreenID = 5932

		_cfg = configuration

		' Header labels use a 14-point title font and a 12-point subtitle font, both created
		' through StyleHelper.GetFont with the same two False flags.
		HeaderPanelTitleLabel = New Controls.Labels.Label() With {
			.Font = Helpers.StyleHelper.GetFont(14, False, False),
			.ForeColor = Drawing.Color.White,
			.Caption = "Price Reviews"
		}

		' No caption is set here, so the subtitle starts empty until something assigns its
		' Caption.
		HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {
			.Font = Helpers.StyleHelper.GetFont(12, False, False),
			.ForeColor = Drawing.Color.Yellow
		}

		' The caption is computed once, at construction, as the current user's display name and
		' role joined by " - ". A later change to the current user does not refresh this label.
		' AutoSize is off and alignment is TopRight, so the text sits against the right edge of
		' whatever width the label is given.
		HeaderPanelUserInfoLabel = New Controls.Labels.Label() With {
				.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = Helpers.StyleHelper.GetFont(8.25, False, False),
				.ForeColor = Drawing.Color.White,
				.TextAlignment = Drawing.ContentAlignment.TopRight
			}

		' The expanded and collapsed filter labels share the caption, font and colour. They differ
		' only in orientation: the collapsed one draws its text vertically, which suits a narrow
		' collapsed panel.
		FilterPanelExpandedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White}
		FilterPanelCollapsedFilterLabel = New Controls.Labels.Label() With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}
		' All four filter-panel buttons are given the same height of 29, so they line up with one
		' another.
		FilterPanelCollapseButton = New Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
		FilterPanelExpandButton = New Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
		' In the WinForms access-key convention, an ampersand marks the following letter. Filter
		' marks F and Clear marks L, so the two buttons do not claim the same letter.
		FilterPanelFilterButton = New Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
		FilterPanelClearButton = New Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
		' The validation label starts with an empty caption, so nothing shows until a message is
		' assigned. It uses a bold 8-point font and a colour given as explicit RGB components.
		Filter_ValidationLabel = New Controls.Labels.Label() With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

		' These three labels only display text, so each gets Read as its design permission type.
		' The filter inputs and their captions below follow the same pattern.
		FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' The tab's Name "Grid" is the same string passed as the second argument when the TabStrip
		' is built, so that argument refers to this tab.
		GridTab = New Layout.Tabs.Tab() With {
			.Name = "Grid",
			.Caption = "Price Reviews"
		}
		' Ties the tab to the "Client Price Review" security group, the same group string used by
		' the visible grid columns and the grid itself.
		GridTab.ControlPermissions.SecurityGroup = "Client Price Review"

		' Each filter input is paired with a caption label. The input is flagged IsFilter and the
		' label IsFilterLabel, and every filter input uses height 23.
		ClientIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "ClientIDFilterComboBox", .IsFilter = True, .Height = 23}
		ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		ClientIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Client:"}
		ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' Same pattern as the client filter, this time for the review status. The control name is
		' spelled to match its property name, as with every other filter control.
		FilterClientPriceReviewStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FilterClientPriceReviewStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
		FilterClientPriceReviewStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		FilterClientPriceReviewStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Status:"}
		FilterClientPriceReviewStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' The four date pickers share one format (day/month/four-digit year) and one allowed
		' range, from 1 January 1900 to 1 January 2050. CDate parses these strings by the current
		' culture, but both are unambiguous because day and month are both 01.
		LastPriceReviewFromDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "LastPriceReviewFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		LastPriceReviewFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		LastPriceReviewFromDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Last Review From Date:"}
		LastPriceReviewFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' Together with the picker above, this forms a from/to pair for the last review date.
		' Nothing in this class checks that the from value is not after the to value.
		LastPriceReviewToDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "LastPriceReviewToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		LastPriceReviewToDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		LastPriceReviewToDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Last Review To Date:"}
		LastPriceReviewToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' First half of a second from/to pair, this one for the next review due date. It has the
		' same format and range as the last-review pickers.
		NextPriceReviewDueFromDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "NextPriceReviewDueFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		NextPriceReviewDueFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		NextPriceReviewDueFromDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Next Review Due From Date:"}
		NextPriceReviewDueFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' Closing bound of the next-review-due range, built identically to its from counterpart.
		NextPriceReviewDueToDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "NextPriceReviewDueToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
		NextPriceReviewDueToDateFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
		NextPriceReviewDueToDateFilterDatePicker_Label = New Controls.Labels.Label() With {.IsFilterLabel = True, .ForeColor = Drawing.Color.White, .Caption = "Next Review Due To Date:"}
		NextPriceReviewDueToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Read

		' The six row-state columns (valid, changed, deleted, error flag, error button, error
		' text) use literal names rather than Silos field constants. All of them use Hidden
		' permission and no header caption.
		Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Unlike the other bookkeeping columns, the error-button column has a width of 21 and is
		' pinned to the left, so it stays in place when the grid scrolls horizontally.
		Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' ClientID, the status ID and TrafficLightID take their names from the
		' Silos.ClientPriceReview_FullList.Fields constants. They are Numeric and Hidden, so they
		' carry data without being shown.
		Grid_Columns.ClientID = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.CLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.FilterClientPriceReviewStatusID = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.FILTERCLIENTPRICEREVIEWSTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' ClientName is the first column with a header caption and Write permission. Like every
		' visible data column, it names "Client Price Review" as its security group.
		Grid_Columns.ClientName = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.CLIENTNAME, Controls.Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The vbCrLf in the header splits the caption over two lines. The "n0" format is the
		' standard .NET number format with group separators and no decimals, so under an English
		' culture 1234 displays as 1,234. Values are right-aligned.
		Grid_Columns.ClientInvoiceLineTypeCount = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.CLIENTINVOICELINETYPECOUNT, Controls.Grids.ColumnType.Numeric, "No of Selected" & vbCrLf & "Line Types", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
		Grid_Columns.ClientPriceCount = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.CLIENTPRICECOUNT, Controls.Grids.ColumnType.Numeric, "No of Priced" & vbCrLf & "Line Types", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
		' The two review-date columns are 90 wide, centred, and use the pattern "dd MMM yyyy": a
		' two-digit day, an abbreviated month name and a four-digit year.
		Grid_Columns.LastPriceReviewDate = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.LASTPRICEREVIEWDATE, Controls.Grids.ColumnType.Text, "Last Price" & vbCrLf & "Review Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
		Grid_Columns.NextPriceReviewDueDate = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.NEXTPRICEREVIEWDUEDATE, Controls.Grids.ColumnType.Text, "Next Price" & vbCrLf & "Review Due Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
		' A Separator-type column, 5 wide, with no header or data field, sits between the
		' next-review-due date and the status name.
		Grid_Columns.PreSeparator133344 = New Controls.Grids.GridColumn("PreSeparator133344", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Shows the status as text, headed "Status", alongside the hidden numeric status ID above.
		Grid_Columns.ClientPriceReviewStatusName = New Controls.Grids.GridColumn(Silos.ClientPriceReview_FullList.Fields.CLIENTPRICEREVIEWSTATUSNAME, Controls.Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Client Price Review", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' The three menu items are locals. They reach the grid only through the list given to the
		' GridDropdownButton column, and each names that column as its parent.
		Dim addPriceReviewMenuItem As New Controls.Grids.DropDownButtonMenuItem("GRID_ADDCLIENTPRICEREVIEWBUTTON", "Add Price Review", Nothing, "GridDropdownButton", "Client Price Review", False, True, Controls.Grids.DropDownButtonMenuItemType.Normal, Nothing, Nothing)
		Dim viewPriceReviewMenuItem As New Controls.Grids.DropDownButtonMenuItem("GRID_VIEWCLIENTPRICEREVIEWBUTTON", "Price Review History >>", Nothing, "GridDropdownButton", "Client Price Review", False, False, Controls.Grids.DropDownButtonMenuItemType.Normal, Nothing, Nothing)
		' This item is the only one in the group tied to the "Client Prices" security group rather
		' than "Client Price Review".
		Dim viewClientPriceMenuItem As New Controls.Grids.DropDownButtonMenuItem("GRID_VIEWCLIENTPRICEBUTTON", "Client Prices >>", Nothing, "GridDropdownButton", "Client Prices", False, False, Controls.Grids.DropDownButtonMenuItemType.Normal, Nothing, Nothing)

		' The dropdown column is pinned to the right with a width of 100, so it stays visible
		' during horizontal scrolling. It carries the three menu items above and uses the
		' "Universal Full Access" security group.
		Grid_Columns.GridDropdownButton = New Controls.Grids.GridColumn("GridDropdownButton", Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of Controls.Grids.DropDownButtonMenuItem) From {addPriceReviewMenuItem, viewPriceReviewMenuItem, viewClientPriceMenuItem}, Nothing, Nothing, Nothing)

		' Built only after every Grid_Columns property has been assigned, so the shared properties
		' already hold their columns when the grid is given the structure's type. The CLIENTID
		' field name is passed alongside it.
		Grid = New Controls.Grids.Grid(
			"Grid",
			GetType(Grid_Columns),
			Silos.ClientPriceReview_FullList.Fields.CLIENTID,
			Security.PermissionType.Read,
			False,
			False,
			True,
			False,
			False,
			False,
			"Client Price Review",
			False,
			Nothing,
			Nothing,
			Nothing,
			False,
			False)

		' The strip holds the single GridTab. The second argument, "Grid", matches that tab's
		' Name.
		Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
		' Must come after Tabs is assigned. It is also the only place where the stored
		' configuration is used.
		Tabs.UseCustomKeyHandlers(_cfg)
	End Sub

#End Region
	
#Region " Screen Controls "
	
	''' <summary>
	''' Like the other control properties, this one is public and settable. Replacing it after
	''' construction swaps the control without re-applying any of the settings made in the
	''' constructor.
	''' </summary>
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

	
	''' <summary>
	''' Nullable, but always set by the constructor.
	''' </summary>
	Public Property AppScreenID As Integer?

	
	Public Property Tabs As Layout.Tabs.TabStrip

	
	Public Property GridTab As Layout.Tabs.Tab

	
	Public Property ClientIDFilterComboBox As Controls.ComboBoxes.ComboBox

	
	Public Property ClientIDFilterComboBox_Label As Controls.Labels.Label

	
	Public Property FilterClientPriceReviewStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox

	
	Public Property FilterClientPriceReviewStatusIDFilterComboBox_Label As Controls.Labels.Label

	
	Public Property LastPriceReviewFromDateFilterDatePicker As Controls.DateTimePickers.DatePicker

	
	Public Property LastPriceReviewFromDateFilterDatePicker_Label As Controls.Labels.Label

	
	Public Property LastPriceReviewToDateFilterDatePicker As Controls.DateTimePickers.DatePicker

	
	Public Property LastPriceReviewToDateFilterDatePicker_Label As Controls.Labels.Label

	
	Public Property NextPriceReviewDueFromDateFilterDatePicker As Controls.DateTimePickers.DatePicker

	
	Public Property NextPriceReviewDueFromDateFilterDatePicker_Label As Controls.Labels.Label

	
	Public Property NextPriceReviewDueToDateFilterDatePicker As Controls.DateTimePickers.DatePicker

	
	Public Property NextPriceReviewDueToDateFilterDatePicker_Label As Controls.Labels.Label

	
	''' <summary>
	''' Holds the grid built from Grid_Columns. It is reached through GridTab only by way of the
	''' TabStrip, since the constructor never attaches it to the tab directly.
	''' </summary>
	Public Property Grid As Controls.Grids.Grid

	
#End Region

#Region " Grid Columns "

	''' <summary>
	''' Every member is Shared, so all Fields instances share one set of columns. Constructing
	''' another Fields replaces every column here, including those the earlier instance's grid was
	''' built from.
	''' </summary>
	Friend Structure Grid_Columns
		Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
		Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
		Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
		Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
		Public Shared Property ClientID As Controls.Grids.GridColumn
		Public Shared Property FilterClientPriceReviewStatusID As Controls.Grids.GridColumn
		Public Shared Property TrafficLightID As Controls.Grids.GridColumn
		Public Shared Property ClientName As Controls.Grids.GridColumn
		Public Shared Property ClientInvoiceLineTypeCount As Controls.Grids.GridColumn
		Public Shared Property ClientPriceCount As Controls.Grids.GridColumn
		Public Shared Property LastPriceReviewDate As Controls.Grids.GridColumn
		Public Shared Property NextPriceReviewDueDate As Controls.Grids.GridColumn
		''' <summary>
		''' The separator column is stored under this literal name, the same string passed to its
		''' GridColumn constructor.
		''' </summary>
		Public Shared Property PreSeparator133344 As Controls.Grids.GridColumn
		Public Shared Property ClientPriceReviewStatusName As Controls.Grids.GridColumn
		Public Shared Property GridDropdownButton As Controls.Grids.GridColumn
	End Structure

#End Region
	
End Class
End Namespace

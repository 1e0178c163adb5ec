' Builds every control that a client price review history list screen needs and exposes each one
' as a property through the IFields interface. The constructor creates the header labels, the
' filter panel buttons and labels, a client combo box and two from/to pairs of date pickers. It
' then fills the Shared column properties of the nested Grid_Columns structure, and only after
' that builds the Grid from that structure's type. A tab strip holding the single grid tab is
' built last and given the stored configuration for its key handling. Nothing here loads data or
' handles events; the controls are only created and configured.
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ToolBars
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.GroupBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Passwords
Imports GALROREN.Common.DAL.Silos
Imports System.Drawing

Namespace ClientPriceReview.List
	''' <summary>
	''' Every public property is assigned in the constructor, so all of them hold a value as soon as
	''' New returns.
	''' </summary>
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		''' <summary>
		''' Used only once, to pass to the tab strip's custom key handlers at the end of the
		''' constructor; being ReadOnly, it cannot be replaced after construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration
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
		''' <summary>
		''' Declared nullable, yet the constructor always gives it a fixed value.
		''' </summary>
		Public Property AppScreenID As Integer?

		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
		Public Property ClientIDFilterComboBox As ComboBox
		Public Property ClientIDFilterComboBox_Label As Label
		Public Property PriceReviewFromDateFilterDatePicker As DatePicker
		Public Property PriceReviewFromDateFilterDatePicker_Label As Label
		Public Property PriceReviewToDateFilterDatePicker As DatePicker
		Public Property PriceReviewToDateFilterDatePicker_Label As Label
		Public Property NextPriceReviewDueFromDateFilterDatePicker As DatePicker
		Public Property NextPriceReviewDueFromDateFilterDatePicker_Label As Label
		Public Property NextPriceReviewDueToDateFilterDatePicker As DatePicker
		Public Property NextPriceReviewDueToDateFilterDatePicker_Label As Label
		Public Property Grid As Grid

		Public Sub New(configuration As Configuration)
			AppScreenID = 5876

			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Price Review History"}
			' The subtitle label is created without a caption; only its font and colour are set
			' here.
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
			' The caption is composed once from the current user's display name and role, joined
			' by " - ", so it does not follow later changes to the current user.
			HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

			' Permission settings are separate statements because a Visual Basic object
			' initializer can only set members of the new object itself, not a property of its
			' ControlPermissions object.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			' The Name "Grid" matches the string passed as the second TabStrip argument below. The
			' security group string "Client Price Review" is repeated on the grid and on each
			' visible column, so a rename must be made at every occurrence.
			GridTab = New Tab With {.Name = "Grid", .Caption = "Price Review History"}
			GridTab.ControlPermissions.SecurityGroup = "Client Price Review"

			' The client filter and the four date pickers all set IsFilter and a Name equal to
			' their property name. Each is paired with a label flagged IsFilterLabel, whose
			' caption is the text shown beside the input.
			ClientIDFilterComboBox = New ComboBox With {
				.Name = "ClientIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			ClientIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Client:"
			}
			ClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			' All four date pickers are configured identically, with the dd/MM/yyyy entry format
			' and the same MinValue and MaxValue. This entry format differs from the "dd MMM yyyy"
			' display format of the grid's date columns.
			PriceReviewFromDateFilterDatePicker = New DatePicker With {
				.Name = "PriceReviewFromDateFilterDatePicker",
				.IsFilter = True,
				.Height = 23,
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050"
			}
			PriceReviewFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			PriceReviewFromDateFilterDatePicker_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Price Review From Date:"
			}
			PriceReviewFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			PriceReviewToDateFilterDatePicker = New DatePicker With {
				.Name = "PriceReviewToDateFilterDatePicker",
				.IsFilter = True,
				.Height = 23,
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050"
			}
			PriceReviewToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			PriceReviewToDateFilterDatePicker_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Price Review To Date:"
			}
			PriceReviewToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			NextPriceReviewDueFromDateFilterDatePicker = New DatePicker With {
				.Name = "NextPriceReviewDueFromDateFilterDatePicker",
				.IsFilter = True,
				.Height = 23,
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050"
			}
			NextPriceReviewDueFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			NextPriceReviewDueFromDateFilterDatePicker_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Next Price Review Due From Date:"
			}
			NextPriceReviewDueFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			NextPriceReviewDueToDateFilterDatePicker = New DatePicker With {
				.Name = "NextPriceReviewDueToDateFilterDatePicker",
				.IsFilter = True,
				.Height = 23,
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050"
			}
			NextPriceReviewDueToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			NextPriceReviewDueToDateFilterDatePicker_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Next Price Review Due To Date:"
			}
			NextPriceReviewDueToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			' These six bookkeeping columns use literal names, are typed String and are Hidden.
			' Like every assignment below, they set Shared properties, so constructing another
			' Fields replaces the column objects for all instances.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			' This is the only bookkeeping column given a width, 21, and the only one pinned; it
			' is pinned left, while the other five have no width and no pinning.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

			' Both ID columns are numeric and hidden. The ClientPriceReviewID field name is also
			' passed to the Grid constructor as its third argument.
			Grid_Columns.ClientID = New GridColumn(ClientPriceReview_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			Grid_Columns.ClientPriceReviewID = New GridColumn(ClientPriceReview_List.Fields.CLIENTPRICEREVIEWID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
			' The visible data columns take their names from the ClientPriceReview_List.Fields
			' constants and are marked CanEdit, even though the Grid itself is created with
			' ReadOnly below.
			Grid_Columns.ClientName = New GridColumn(ClientPriceReview_List.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing, PinnedColumnPosition.None, PermissionType.CanEdit, , , , , 50, , , "Client Price Review")
			' The date columns are typed String but carry a "dd MMM yyyy" format pair and centred
			' alignment at width 90. The vbCrLf splits the header text over two lines.
			Grid_Columns.PriceReviewDate = New GridColumn(ClientPriceReview_List.Fields.PRICEREVIEWDATE, ColumnType.String, "Price Review" & vbCrLf & "Date", 90, PinnedColumnPosition.None, PermissionType.CanEdit, , , , , , , , "Client Price Review", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
			Grid_Columns.PriceReviewCompletedText = New GridColumn(ClientPriceReview_List.Fields.PRICEREVIEWCOMPLETEDTEXT, ColumnType.String, "Price Review" & vbCrLf & "Completed By", Nothing, PinnedColumnPosition.None, PermissionType.CanEdit, , , , , 25, , , "Client Price Review")
			Grid_Columns.NextPriceReviewDueDate = New GridColumn(ClientPriceReview_List.Fields.NEXTPRICEREVIEWDUEDATE, ColumnType.String, "Next Price Review" & vbCrLf & "Due Date", 90, PinnedColumnPosition.None, PermissionType.CanEdit, , , , , , , , "Client Price Review", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
			Grid_Columns.ShortNotes = New GridColumn(ClientPriceReview_List.Fields.SHORTNOTES, ColumnType.String, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.CanEdit, , , , , 103, , , "Client Price Review")
			' The edit button column uses a literal name rather than a field constant and is
			' pinned right with width 29 and caption ">>". It is the only column given True as its
			' seventh argument.
			Grid_Columns.EditClientPriceReviewButton = New GridColumn("GRID_EDITCLIENTPRICEREVIEWBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadOnly, True, , , , , , , "Client Price Review")

			' The Grid is created only after every Grid_Columns property has been filled, so the
			' columns already hold values when it receives GetType(Grid_Columns). Moving this line
			' above the column assignments would hand the Grid a type whose Shared properties are
			' still Nothing on the first construction.
			Grid = New Grid("Grid", GetType(Grid_Columns), ClientPriceReview_List.Fields.CLIENTPRICEREVIEWID, PermissionType.ReadOnly, , , , , , , "Client Price Review")

			' The list contains only GridTab, and "Grid" is that tab's Name.
			Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab) From {GridTab}, "Grid")

			' This must run after Tabs is assigned, and it is the constructor's only use of the
			' stored configuration.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

		''' <summary>
		''' Holds the grid's column definitions as Shared properties, so there is one copy per
		''' application domain rather than one per Fields instance. It has no instance members, and
		''' the Grid refers to it only by its type. Friend keeps it visible only within this
		''' assembly.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property ClientID As GridColumn
			Public Shared Property ClientPriceReviewID As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property PriceReviewDate As GridColumn
			Public Shared Property PriceReviewCompletedText As GridColumn
			Public Shared Property NextPriceReviewDueDate As GridColumn
			Public Shared Property ShortNotes As GridColumn
			Public Shared Property EditClientPriceReviewButton As GridColumn

		End Structure

	End Class
End Namespace

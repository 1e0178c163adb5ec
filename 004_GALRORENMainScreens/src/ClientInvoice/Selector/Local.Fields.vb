' Builds the controls for a client invoice selector screen: header labels, Cancel and Clear
' buttons, a search box, and a results grid whose columns map to the ClientInvoice_Search silo
' fields. The constructor fills the shared Grid_Columns properties first and only then builds the
' grid from GetType(Grid_Columns), so every column is already set when the grid receives that
' type. Because the column properties are Shared, each new instance replaces the column objects
' seen by all instances. The selection and filter properties hold screen state that this class
' only declares and defaults.
Namespace ClientInvoice.Selector
Public Class Fields
	Implements RalnoRo.WinForms.Interfaces.IFields

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label

  Public Property MainClearButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property HasFiltersChanged As Boolean
  Public Property SearchTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SearchTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

	''' <summary>
	''' These are nullable, so Nothing can mean no value instead of borrowing an ID such as 0.
	''' </summary>
	Public Property ClientInvoiceID As Integer? = Nothing
	Public Property InvoiceRef As String = Nothing
	Public Property Main_ClientIDFilter As Integer?

	Public Sub New(ByVal configuration As Configuration)

		'HEADER PANEL - Title
		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Select Client Invoice"}
		' The subtitle gets only a size 12 font and a yellow colour here; no caption is set for it
		' in this constructor.
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

		'BUTTON BAR - Cancel Button
		MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Cancel", .DefaultTabStop = False}

		'BUTTON BAR - Clear Button
		MainClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .DefaultTabStop = False}

		SearchTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Search:"}
		' Design permission is denied for both the search label and the search box; only the box
		' is also placed in the named security group.
		SearchTextBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny
		SearchTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SearchTextBox"}
		SearchTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
		SearchTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Deny

		' The client, invoice and traffic light ID columns are defined but marked Hidden; skipped
		' positional arguments take the constructor's defaults.
		Grid_Columns.ClientID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, , , , RalnoRo.WinForms.Security.PermissionType.Hidden, , , , , , , , Nothing)
		Grid_Columns.ClientInvoiceID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTINVOICEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, , , , RalnoRo.WinForms.Security.PermissionType.Hidden, , , , , , , , Nothing)
		Grid_Columns.TrafficLightID = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.TRAFFICLIGHTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, , , , RalnoRo.WinForms.Security.PermissionType.Hidden, , , , , , , , Nothing)

		Grid_Columns.InvoiceRef = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.INVOICEREF, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Statement Ref")
		' Numeric columns are 60 wide and right-aligned; the format "################0" always
		' shows at least one digit with no separators, so 0 shows as 0 and 12345 as 12345.
		Grid_Columns.StatementVersionNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.STATEMENTVERSIONNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, "Version No", 60, , , , , , , , , , , , , , , System.Drawing.ContentAlignment.MiddleRight, , , , "################0")

		Grid_Columns.ClientName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client")
		Grid_Columns.InvoiceTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.INVOICETYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Statement Type")
		' vbCrLf splits the header over two lines, with Statement above Frequency.
		Grid_Columns.InvoiceFrequencyName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.INVOICEFREQUENCYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Statement" & vbCrLf & "Frequency")
		Grid_Columns.ClientInvoiceGroupTypeName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTINVOICEGROUPTYPENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Invoice" & vbCrLf & "Requirement")
		Grid_Columns.ClientInvoiceGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTINVOICEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Client" & vbCrLf & "Invoice Group")
		Grid_Columns.SalesOrderNo = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.SALESORDERNO, RalnoRo.WinForms.Controls.Grids.ColumnType.Integer, "Consignment" & vbCrLf & "Order No", 60, , , , , , , , , , , , , , , System.Drawing.ContentAlignment.MiddleRight, , , , "################0")
		Grid_Columns.InvoiceStatusName = New RalnoRo.WinForms.Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.INVOICESTATUSNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Status")

		' Select is a button column that is not tied to a silo field, pinned to the right edge at
		' width 55 and given Deny permission.
		Grid_Columns.SelectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_SELECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Select", 55, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Deny, True)

		'RESULTS PANEL - Grid
		Me.Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.CLIENTINVOICEID, RalnoRo.WinForms.Security.PermissionType.Deny)

	End Sub

	Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
	Public Property Grid_Label As RalnoRo.WinForms.Controls.Labels.Label

	''' <summary>
	''' Shared properties make these column definitions a single set per type, not per Fields
	''' instance, so each constructor run overwrites them.
	''' </summary>
	Friend Structure Grid_Columns
		Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ClientInvoiceID As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property TrafficLightID As RalnoRo.WinForms.Controls.Grids.GridColumn

		Public Shared Property InvoiceRef As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property StatementVersionNo As RalnoRo.WinForms.Controls.Grids.GridColumn

		Public Shared Property ClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property InvoiceTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property InvoiceFrequencyName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ClientInvoiceGroupTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property ClientInvoiceGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property SalesOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
		Public Shared Property InvoiceStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn

		Public Shared Property SelectButton As RalnoRo.WinForms.Controls.Grids.GridColumn

	End Structure

End Class
End Namespace

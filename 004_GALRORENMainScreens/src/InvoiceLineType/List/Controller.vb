' On construction, attaches the export button click and the grid button-click and row double-click
' events to the matching BusinessLogic handlers.
Namespace InvoiceLineType.List
	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
			End With
		End Sub

	End Class
End Namespace

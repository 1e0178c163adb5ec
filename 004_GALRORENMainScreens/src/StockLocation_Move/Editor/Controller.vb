' Connects the dialog's controls to the business-logic handlers: save and cancel clicks, text
' changes in both location name boxes, and validation of the stock location name box.
Namespace StockLocation_Move.Editor
Public Class Controller
		''' <summary>
		''' Each construction attaches the handlers once more.
		''' </summary>
		Public Sub New(ByVal [config] As Configuration)

			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged
				AddHandler .Fields.StockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameTextBox_TextChanged
				AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated
			End With

		End Sub
	End Class
End Namespace

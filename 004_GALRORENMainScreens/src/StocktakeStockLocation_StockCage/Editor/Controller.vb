' Wires the save and cancel clicks and the stocktake combo's value change to BusinessLogic
' handlers, so Fields and BusinessLogic must already exist.
Namespace StocktakeStockLocation_StockCage.Editor

	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				'Attach Events here
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.StocktakeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeIDComboBox_SelectedValueChanged

			End With
		End Sub

	End Class

End Namespace

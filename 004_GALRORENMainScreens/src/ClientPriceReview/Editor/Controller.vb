' Connects the editor's buttons and input controls to their BusinessLogic handlers, one handler
' per event. It reads config.Fields and config.BusinessLogic, so both must already exist when the
' constructor runs. Each construction adds the handlers again.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Base

Namespace ClientPriceReview.Editor

	Public Class Controller

		Public Sub New(config As Configuration)

			With config

				AddHandler .Fields.MainDeleteButton.Click, AddressOf config.BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click


				AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientIDComboBox_SelectedValueChanged

				AddHandler .Fields.NextPriceReviewDueDateDatePicker.ValueChanged, AddressOf config.BusinessLogic.NextPriceReviewDueDateDatePicker_ValueChanged

				AddHandler .Fields.NotesTextBox.TextChanged, AddressOf config.BusinessLogic.NotesTextBox_TextChanged

				AddHandler .Fields.PriceReviewCompletedByUIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.PriceReviewCompletedByUIDComboBox_SelectedValueChanged

				AddHandler .Fields.PriceReviewDateDatePicker.ValueChanged, AddressOf config.BusinessLogic.PriceReviewDateDatePicker_ValueChanged

			End With

		End Sub

	End Class

End Namespace

' Connects the save and close clicks and the new-type combo change from Fields to BusinessLogic
' handlers when Configuration builds it.
Namespace Asset_TypeUpdate.Editor
	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.NewAssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewAssetTypeIDComboBox_SelectedValueChanged

			End With
		End Sub
	End Class
End Namespace

' Connects the editor's controls to their handlers. The constructor reads each control from
' config.Fields and subscribes its event to a method on config.BusinessLogic, so the configuration
' object is the only link between the screen and its logic. The class keeps no state of its own,
' and constructing it does all of its work. Nothing here removes a handler, so building a second
' Controller for the same configuration would attach every handler again and run each one twice
' per event.
Imports RalnoRo.WinForms.Helpers.Events

Namespace AssetServiceItem.Editor
Public Class Controller

	''' <summary>
	''' The With block lets every subscription below refer to config.Fields and config.BusinessLogic
	''' through the leading dot.
	''' </summary>
	Public Sub New(config As Configuration)
		With config

			'MainSave click behaviour
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


			'Prev/Next behaviour
			AddHandler .Fields.Main_EditAssetServiceItem_PrevButton.Click, AddressOf .BusinessLogic.Main_EditAssetServiceItem_PrevButton_Click
			AddHandler .Fields.Main_EditAssetServiceItem_NextButton.Click, AddressOf .BusinessLogic.Main_EditAssetServiceItem_NextButton_Click

			'ShowFailureCategory behaviour
			AddHandler .Fields.Main_ShowFailureCategoryButton.Click, AddressOf .BusinessLogic.Main_ShowFailureCategoryButton_Click

			' This handler is named in capitals. Visual Basic names are case-insensitive, so it
			' binds to the same method however it is cased.
			AddHandler .Fields.Main_EditAssetServiceItem_FileButton.Click, AddressOf .BusinessLogic.MAIN_EDITASSETSERVICEITEM_FILEBUTTON_Click

			AddHandler .Fields.CannibalisePartsYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CannibalisePartsYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.CompositeFailureCodeTextBox.TextChanged, AddressOf .BusinessLogic.CompositeFailureCodeTextBox_TextChanged
			' Both TextChanged and Validated are wired for this box. TextChanged runs on every
			' edit, while Validated runs only once focus leaves the box and its validation has
			' passed.
			AddHandler .Fields.CompositeFailureCodeTextBox.Validated, AddressOf .BusinessLogic.CompositeFailureCodeTextBox_Validated
			AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
			AddHandler .Fields.PostTestResultTextTextBox.TextChanged, AddressOf .BusinessLogic.PostTestResultTextTextBox_TextChanged
			AddHandler .Fields.PostTestResultTextTextBox.Validated, AddressOf .BusinessLogic.PostTestResultTextTextBox_Validated
			AddHandler .Fields.PreTestResultTextTextBox.TextChanged, AddressOf .BusinessLogic.PreTestResultTextTextBox_TextChanged
			AddHandler .Fields.PreTestResultTextTextBox.Validated, AddressOf .BusinessLogic.PreTestResultTextTextBox_Validated
			AddHandler .Fields.RepairSuccessYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepairSuccessYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.SIMIMEINoTextBox.TextChanged, AddressOf .BusinessLogic.SIMIMEINoTextBox_TextChanged
			AddHandler .Fields.SoftwareCodeTextBox.TextChanged, AddressOf .BusinessLogic.SoftwareCodeTextBox_TextChanged


			'Keyboard Support
			AddHandler .Fields.CompositeFailureCodeTextBox.EnterKeyPressed, AddressOf .BusinessLogic.CompositeFailureCodeTextBox_EnterKeyPressed
			' EnterKeyPressed is an event of these helper controls, not a standard WinForms event.
			' Only these two controls get Enter-key handling.
			AddHandler .Fields.RepairSuccessYNAnswerIDComboBox.EnterKeyPressed, AddressOf .BusinessLogic.RepairSuccessYNAnswerIDComboBox_EnterKeyPressed
		End With
	End Sub


End Class
End Namespace

' Connects the dialog's controls to BusinessLogic handlers: the save and cancel clicks, action
' text changes and both combo box selection changes. It reads Fields and BusinessLogic from the
' configuration, so both must exist before construction.
Namespace RepatAssetAction.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ActionTextTextBox.TextChanged, AddressOf .BusinessLogic.ActionTextTextBox_TextChanged
        AddHandler .Fields.ClaimOwnershipYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClaimOwnershipYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.OwnerClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OwnerClientIDComboBox_SelectedValueChanged

      End With
    End Sub
  End Class
End Namespace

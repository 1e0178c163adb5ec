' Wires the editor's control events to the BusinessLogic handlers: Save, Cancel and the four input
' controls each get one handler. It is built from the configuration, so Fields and BusinessLogic
' must exist before it.
Imports RalnoRo.WinForms.Controls.Buttons
Namespace DebitCreditInvoiceLineType.Editor
Public Class Controller

  Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.InvoiceTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.IsNCRRefReqCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNCRRefReqCheckBox_ToggleStateChanged
      AddHandler .Fields.LineTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.LineTypeNameTextBox_TextChanged
      AddHandler .Fields.NominalCodeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NominalCodeIDComboBox_SelectedValueChanged

    End With
  End Sub


End Class
End Namespace

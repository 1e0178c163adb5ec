' Connects the editor's controls to BusinessLogic handlers: clicks on the save and cancel buttons
' and value changes on the two invoice group combo boxes. The constructor needs config's Fields
' and BusinessLogic to exist already.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace SalesOrder_Add.Editor
Public Class Controller

  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.ClientInvoiceGroupTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.ClientInvoiceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDComboBox_SelectedValueChanged
    End With
  End Sub

End Class
End Namespace

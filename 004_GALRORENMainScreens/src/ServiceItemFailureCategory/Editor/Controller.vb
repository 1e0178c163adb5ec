' Connects the editor's buttons and input controls to the BusinessLogic handlers when it is
' constructed, so Fields and BusinessLogic must already exist. No handler is ever removed, so a
' second Controller built for the same configuration would make each event run its handler twice.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons

Namespace ServiceItemFailureCategory.Editor

Public Class Controller

  Public Sub New(config As Configuration)
    With config
      ' The three buttons map to delete, save and cancel. The handlers below react to each value
      ' change on the combo boxes, check boxes and warranty year text box.
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.FailureTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FailureTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
      AddHandler .Fields.IsRepairableCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepairableCheckBox_ToggleStateChanged
      AddHandler .Fields.IsWarrantyCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWarrantyCheckBox_ToggleStateChanged
      AddHandler .Fields.WarrantyYearTextBox.TextChanged, AddressOf .BusinessLogic.WarrantyYearTextBox_TextChanged
      AddHandler .Fields.IsPhotoReqOnNonRepairableFailureCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPhotoReqOnNonRepairableFailureCheckBox_ToggleStateChanged
      AddHandler .Fields.FailureCategoryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FailureCategoryIDComboBox_SelectedValueChanged

    End With
  End Sub


End Class
End Namespace

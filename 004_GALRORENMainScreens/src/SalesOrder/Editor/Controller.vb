' Connects the editor's field controls to BusinessLogic handlers, so every click, text, toggle and
' selection change on the dialog is handled in BusinessLogic. The constructor reads Fields and
' BusinessLogic from the configuration, so both must exist before it runs.
' Configuration.Initialise ensures this by creating the Controller after them, and only once per
' configuration.
Namespace SalesOrder.Editor
Public Class Controller

  Public Sub New(config As Configuration)
    With config

      ' Both buttons use Click; the cancel button is routed to CancelButton_Click.
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      ' Combo boxes react to SelectedValueChanged, the pallet count to every text change and the
      ' chargeable check box to each toggle change.
      AddHandler .Fields.ConsignmentClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDComboBox_SelectedValueChanged
      AddHandler .Fields.ExpectedPalletCountTextBox.TextChanged, AddressOf .BusinessLogic.ExpectedPalletCountTextBox_TextChanged
      AddHandler .Fields.IsChargeableCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsChargeableCheckBox_ToggleStateChanged
      AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
      AddHandler .Fields.OriginatorClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OriginatorClientIDComboBox_SelectedValueChanged
      AddHandler .Fields.RepatriatedFromClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RepatriatedFromClientIDComboBox_SelectedValueChanged
      AddHandler .Fields.SalesOrderTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SalesOrderTypeIDComboBox_SelectedValueChanged

      ' The invoice group, invoice group type and collection address combos are wired in the same
      ' way.
      AddHandler .Fields.ClientInvoiceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDComboBox_SelectedValueChanged
      AddHandler .Fields.ClientInvoiceGroupTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.CollectionAddressIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CollectionAddressIDComboBox_SelectedValueChanged

    End With
  End Sub

End Class
End Namespace

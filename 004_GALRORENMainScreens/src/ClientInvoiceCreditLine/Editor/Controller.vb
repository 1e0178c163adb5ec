Option Explicit On
Option Strict On

Namespace ClientInvoiceCreditLine.Editor

  ''' <summary>
  ''' Routes the editor's button clicks, combo box selections and text edits to matching handlers on
  ''' the configuration's business logic, all wired in the constructor. The class holds no state of
  ''' its own; after construction, the controls' event lists keep the business logic object
  ''' reachable.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Wires control events to BusinessLogic, so Fields and BusinessLogic must already exist. Each
    ''' construction adds the handlers again.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' SelectedValueChanged also fires when the selected value is set from code, not only when
        ' the user picks an item.
        AddHandler .Fields.DebitCreditInvoiceLineTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged
        ' TextChanged fires on every keystroke and whenever code assigns the Text property, so
        ' these handlers run often.
        AddHandler .Fields.DescriptionTextBox.TextChanged, AddressOf .BusinessLogic.DescriptionTextBox_TextChanged
        AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
        AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
        AddHandler .Fields.NCRRefTextBox.TextChanged, AddressOf .BusinessLogic.NCRRefTextBox_TextChanged
        AddHandler .Fields.RelatedClientInvoiceSummaryLineIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RelatedClientInvoiceSummaryLineIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace

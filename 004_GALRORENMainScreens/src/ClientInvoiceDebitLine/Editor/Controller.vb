' Connects the save and cancel button clicks, the line-type combo's value change and the three
' text boxes' text changes to their BusinessLogic handlers.
Namespace ClientInvoiceDebitLine.Editor
    Public Class Controller
        ''' <summary>
        ''' Reads config.Fields and config.BusinessLogic, so both must exist before this is
        ''' constructed.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DebitCreditInvoiceLineTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.DescriptionTextBox.TextChanged, AddressOf .BusinessLogic.DescriptionTextBox_TextChanged
                AddHandler .Fields.ItemPriceTextBox.TextChanged, AddressOf .BusinessLogic.ItemPriceTextBox_TextChanged
                AddHandler .Fields.ItemQtyTextBox.TextChanged, AddressOf .BusinessLogic.ItemQtyTextBox_TextChanged
            End With

        End Sub


    End Class


End Namespace

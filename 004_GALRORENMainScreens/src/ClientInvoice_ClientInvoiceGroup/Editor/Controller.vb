' Attaches, in its constructor, the Save and Cancel clicks and both combo box selection changes to
' BusinessLogic handlers, so Fields and BusinessLogic must exist before it is created.
Namespace ClientInvoice_ClientInvoiceGroup.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            ' BUTTONS
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


            AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.ClientInvoiceGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientInvoiceGroupIDComboBox_SelectedValueChanged


        End With

    End Sub

End Class
End Namespace

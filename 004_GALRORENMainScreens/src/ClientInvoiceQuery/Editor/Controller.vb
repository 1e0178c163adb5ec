' Connects the editor's controls to their BusinessLogic handlers: the save and cancel buttons'
' Click events, plus the change events of the three text boxes and the closed-by combo box. All
' wiring happens in the constructor, which Configuration runs once per instance, after Fields and
' BusinessLogic exist.
Imports RalnoRo.WinForms

Namespace ClientInvoiceQuery.Editor
Public Class Controller

    Public Sub New(config As Configuration)

        With config

            ' wire up events
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


            AddHandler .Fields.QueryByTextTextBox.TextChanged, AddressOf .BusinessLogic.QueryByTextTextBox_TextChanged
            AddHandler .Fields.QueryClosedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QueryClosedByUIDComboBox_SelectedValueChanged
            AddHandler .Fields.QueryClosedNotesTextBox.TextChanged, AddressOf .BusinessLogic.QueryClosedNotesTextBox_TextChanged
            AddHandler .Fields.QueryNotesTextBox.TextChanged, AddressOf .BusinessLogic.QueryNotesTextBox_TextChanged


        End With

    End Sub

End Class
End Namespace

' Connects the editor's save button, cancel button and handling-unit count text box events to
' their BusinessLogic handlers, once, when Configuration.Initialise builds the controller after
' Fields and BusinessLogic.
Namespace StockLocation_HandlingUnit.Editor
Public Class Controller

        Public Sub New(ByVal config As Configuration)

            ' set context
            With config

                ' Main
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.HandlingUnitCountTextBox.TextChanged, AddressOf .BusinessLogic.HandlingUnitCountTextBox_TextChanged

            End With

        End Sub

    End Class

End Namespace

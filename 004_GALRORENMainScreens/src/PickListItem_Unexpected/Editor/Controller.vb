' Wires the save button, cancel button and text-box change events to BusinessLogic handlers, so it
' must be constructed after BusinessLogic exists.
Imports RalnoRo.WinForms.Constants

Namespace PickListItem_Unexpected.Editor

    Public Class Controller

        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ItemStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ItemStockLocationNameTextBox_TextChanged

            End With
        End Sub

    End Class

End Namespace

' Connects the save and cancel buttons and the stock location text box's TextChanged and Validated
' events to BusinessLogic handlers. Configuration must therefore build Fields and BusinessLogic
' before this constructor runs.
Namespace StocktakeItem.Editor
    Public Class Controller

        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.StockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameTextBox_TextChanged
                AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated
            End With
        End Sub

    End Class
End Namespace

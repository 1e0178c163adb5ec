' Attaches the Save, Cancel and two TextChanged events to BusinessLogic handlers once, when
' Configuration.Initialise constructs it after Fields and BusinessLogic exist.
Namespace StockLocation_Complete.Editor

Public Class Controller

    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.StockCageStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_TextChanged
            AddHandler .Fields.StockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_TextChanged
        End With
    End Sub

End Class

End Namespace

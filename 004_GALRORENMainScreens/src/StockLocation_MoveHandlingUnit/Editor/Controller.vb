' Connects the editor's button and text box events to the matching BusinessLogic handlers when it
' is constructed, so Configuration must already hold Fields and BusinessLogic.
Imports RalnoRo.WinForms.Controls

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config
            'Buttons
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            'TextBoxes
            AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged
            AddHandler .Fields.StockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameTextBox_TextChanged
            ' Only the stock location name box gets a Validated handler; the parent name box
            ' reports text changes only.
            AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated


        End With


    End Sub

End Class
End Namespace

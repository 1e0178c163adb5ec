' Connects the Save and Cancel button clicks, and the stock location name boxes' TextChanged and
' Validated events, to the matching BusinessLogic handlers when constructed. It reads Fields and
' BusinessLogic from the Configuration, so both must already exist.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace StockLocation_MoveStockCage.Editor
  Public Class Controller

#Region "'New' Method"
    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged
        AddHandler .Fields.StockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameTextBox_TextChanged
        AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated
      End With

    End Sub
#End Region

  End Class
End Namespace

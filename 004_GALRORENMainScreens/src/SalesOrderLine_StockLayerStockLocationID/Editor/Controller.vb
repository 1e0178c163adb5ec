Imports RalnoRo.WinForms

Namespace SalesOrderLine_StockLayerStockLocationID.Editor
''' <summary>
''' Wires the dialog's button and text events to BusinessLogic at construction. Fields and
''' BusinessLogic must already exist on the configuration.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Constructing a second Controller on the same configuration attaches every handler again, so
    ''' each event would then run its BusinessLogic handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_AddStockCageButton.Click, AddressOf .BusinessLogic.Main_AddStockCageButton_Click
            ' TextChanged fires on every change to Text, including assignments made by code, so
            ' this handler also runs whenever the box is filled programmatically.
            AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
            AddHandler .Fields.StockCageStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_TextChanged
            ' Validated fires only after focus leaves the box and validation succeeds, so this box
            ' gets per-edit handling above plus a single on-leave step here.
            AddHandler .Fields.StockCageStockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockCageStockLocationNameTextBox_Validated
            AddHandler .Fields.StockLayerStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLayerStockLocationNameTextBox_TextChanged
            AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged

        End With
    End Sub
End Class
End Namespace

' Connects the editor's field controls to their BusinessLogic handlers: the save and cancel
' clicks, text changes on both name boxes, and validation of the stock location name.
Namespace StockLocation_MoveDeliveryPallet.Editor
  Public Class Controller
    Public Sub New(ByVal config As StockLocation_MoveDeliveryPallet.Editor.Configuration)
      ' Reads Fields and BusinessLogic from the configuration, so both must exist before this
      ' constructor runs, as Initialise ensures.
      With config
        '.............
        'Main Save
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        '.............
        'Cancel
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        '.............
        'ParentStockLocationName
        AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged
        '.............
        'StockLocationName
        AddHandler .Fields.StockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.StockLocationNameTextBox_TextChanged
        ' Validated fires after focus leaves the box and validation succeeds, unlike TextChanged,
        ' which fires on every edit.
        AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated
        '.............

      End With
    End Sub
  End Class
End Namespace

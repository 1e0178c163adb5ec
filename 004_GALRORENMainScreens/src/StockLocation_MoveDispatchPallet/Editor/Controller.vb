' Written for StockLocation_MoveDispatchPallet.Editor (this file stands nowhere for it), following the
' Controller of its twin screen StockLocation_MoveDeliveryPallet.Editor, whose Fields, DataBinder,
' CustomMethods and View match this screen's member for member.
Namespace StockLocation_MoveDispatchPallet.Editor
  Public Class Controller
    ''' <summary>
    ''' Hooks the save, cancel and text box events to BusinessLogic. Each new Controller adds
    ''' another set of handlers, so only one should be created per configuration.
    ''' </summary>
    Public Sub New(ByVal config As StockLocation_MoveDispatchPallet.Editor.Configuration)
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
        AddHandler .Fields.StockLocationNameTextBox.Validated, AddressOf .BusinessLogic.StockLocationNameTextBox_Validated
        '.............

      End With
    End Sub
  End Class
End Namespace

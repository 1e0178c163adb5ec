' Wires the save button, cancel button and stock location text box events to the matching
' BusinessLogic handlers during construction, so Fields and BusinessLogic must already exist when
' a Controller is created.
Namespace PickListItem_Received.Editor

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

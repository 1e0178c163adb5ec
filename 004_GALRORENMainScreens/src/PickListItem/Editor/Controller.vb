' Subscribes the editor's Save and Cancel clicks and the item text box's TextChanged and
' EnterKeyPressed events to BusinessLogic handlers. Configuration.Initialise constructs it after
' Fields and BusinessLogic, which it reads through config.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace PickListItem.Editor
  Public Class Controller

    Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.ItemStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ItemStockLocationNameTextBox_TextChanged

        AddHandler .Fields.ItemStockLocationNameTextBox.EnterKeyPressed, AddressOf .BusinessLogic.ItemStockLocationNameTextBox_EnterKeyPressed
      End With
    End Sub

  End Class
End Namespace

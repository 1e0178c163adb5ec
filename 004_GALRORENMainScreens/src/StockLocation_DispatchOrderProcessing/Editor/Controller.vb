' Wires the editor's control events to BusinessLogic handlers, once, in the constructor: three
' button clicks and two TextChanged events. It reads config.Fields and config.BusinessLogic, so
' Configuration.Initialise creates both before this class. This class removes no handlers.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons

Namespace StockLocation_DispatchOrderProcessing.Editor
    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddStockLocationButton.Click, AddressOf .BusinessLogic.Main_AddStockLocationButton_Click

                AddHandler .Fields.DispatchPalletStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.DispatchPalletStockLocationNameTextBox_TextChanged

                AddHandler .Fields.SuggestedParentStockLocationFullNameTextBox.TextChanged, AddressOf .BusinessLogic.SuggestedParentStockLocationFullNameTextBox_TextChanged

            End With

        End Sub


    End Class

End Namespace

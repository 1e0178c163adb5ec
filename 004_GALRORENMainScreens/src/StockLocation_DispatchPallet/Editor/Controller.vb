' Connects the dialog's button clicks and the three field change events to their BusinessLogic
' handlers. It is built once in Initialise, after Fields and BusinessLogic exist, since it reads
' both here.
Option Strict On

Namespace StockLocation_DispatchPallet.Editor

    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                'Main Form Actions 
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Field Events
                AddHandler .Fields.LayerCountTextBox.TextChanged, AddressOf .BusinessLogic.LayerCountTextBox_TextChanged
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.ParentStockLocationNameTextBox.TextChanged, AddressOf .BusinessLogic.ParentStockLocationNameTextBox_TextChanged



            End With
        End Sub


    End Class

End Namespace

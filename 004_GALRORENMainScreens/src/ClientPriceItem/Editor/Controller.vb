' Connects the screen's controls to BusinessLogic handlers for save and cancel clicks, changes to
' the from date, and text changes in the increment amount and percent boxes. It relies on
' Configuration having created both Fields and BusinessLogic before this constructor runs.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Namespace ClientPriceItem.Editor

    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.FromDateDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateDatePicker_ValueChanged
                AddHandler .Fields.IncrementAmountTextBox.TextChanged, AddressOf .BusinessLogic.IncrementAmountTextBox_TextChanged
                AddHandler .Fields.IncrementPercentTextBox.TextChanged, AddressOf .BusinessLogic.IncrementPercentTextBox_TextChanged
            End With

        End Sub

    End Class

End Namespace

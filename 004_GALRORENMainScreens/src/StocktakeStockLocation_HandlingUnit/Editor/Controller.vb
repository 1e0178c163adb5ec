' Attaches the save and cancel clicks and the stocktake combo's value change to BusinessLogic
' handlers, reading both from a fully built configuration.
Namespace StocktakeStockLocation_HandlingUnit.Editor

Public Class Controller

    Public Sub New(ByVal config As Configuration)

        ' BUTTONS
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.StocktakeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StocktakeIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class

End Namespace

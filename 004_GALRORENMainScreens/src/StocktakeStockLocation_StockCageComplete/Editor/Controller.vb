' Connects the dialog's Save and Cancel clicks and the Yes/No combo box changes to BusinessLogic
' handlers; Configuration must create Fields and BusinessLogic before constructing it.
Namespace StocktakeStockLocation_StockCageComplete.Editor
  Public Class Controller

#Region " New "

    Public Sub New(config As Configuration)
      With config
        ' ------------------------------------------------------------
        ' Attach Events
        ' ------------------------------------------------------------

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.YNAnswerIDComboBox_SelectedValueChanged

      End With
    End Sub

#End Region

  End Class
End Namespace

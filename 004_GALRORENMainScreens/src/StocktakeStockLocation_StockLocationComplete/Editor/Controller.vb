' Connects the save and close buttons to their BusinessLogic click handlers, so it must be
' constructed after Fields and BusinessLogic exist on the configuration.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Class Controller

#Region "Declarations"
  Public Sub New(config As Global.GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Configuration)

    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
    End With
  End Sub
#End Region

#Region "Properties"
#End Region

#Region "Methods"
#End Region

End Class
End Namespace

' Custom handler that, after navigation, recalculates a stocktake's totals and replaces the
' current screen with the stocktake details screen.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Stocktake.Details
Imports RalnoRo.WinForms.Interfaces
Namespace StocktakeItem.Details

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub


    Friend Function EDITSTOCKTAKESTOCKLOCATION_STOCKLOCATIONCOMPLETEBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As RalnoRo.WinForms.Interfaces.IFields) As ICustomMethodResult

      ' Without a stocktake ID there is nothing to total or reopen, so the handler cancels.
      If _cfg.Fields.StocktakeID Is Nothing Then Return New CustomMethodCancel

      Dim proc = APSV.DataLayer.Stocktake_CalcTotals.Execute(_cfg.Fields.StocktakeID, False, Nothing)
      If proc.Success = False Then Return New CustomMethodError(proc)

      ' Reopens the same stocktake with its item tab flagged, then closes this screen.
      App.MainForm.OpenScreen(GetType(Screens.Stocktake.Details.Configuration), New Screens.Stocktake.Details.SpawnParameters With {.StocktakeID = _cfg.Fields.StocktakeID, .IsStocktakeItemTab = True}, False)
      MainForm.CloseScreen(_cfg)

      Return New CustomMethodSuccess

    End Function

  End Class

End Namespace

' Implements ISpawnParameters with two settable Boolean flags for spawn call values. Both flags
' start as False until a caller sets them.
Namespace DispatchOrderStockLocation_StockCageFull.List
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Public Properties "

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

  End Class


End Namespace

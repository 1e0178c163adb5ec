' Carries the stock location ID into the editor. DataBinder copies it into Fields on first load.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "ISpawnParameterProperties"
  Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region "Spawn Parameters"

  Public Property StocktakeStockLocationID() As Integer?
    Get
      Return _StocktakeStockLocationID
    End Get
    Set(value As Integer?)
      _StocktakeStockLocationID = value
      ' Only a non-null value sets HasSpawnCallValue, and assigning Nothing later leaves the flag
      ' True. For example, setting 7 and then Nothing keeps it True.
      If value.HasValue Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property
  Private _StocktakeStockLocationID As Integer? = Nothing
#End Region
End Class
End Namespace

' Carries the optional values a caller passes when it opens the dispatch-pallet details screen.
' Setting any of the three value properties to a value turns on HasSpawnCallValue. Only the
' dispatch-layer stock location also turns on HasVisibleFilterSpawnCallValue. The setters only
' ever set the flags to True, so assigning Nothing afterwards leaves them on.
Imports RalnoRo.WinForms.Interfaces

Namespace StockLocation_DispatchPallet.Details
Public Class SpawnParameters

  Implements ISpawnParameters

#Region "Properties"

  Private _HasSpawnCallValue As Boolean = False
  Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Get
      Return _HasSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasSpawnCallValue = value
    End Set
  End Property

  Private _HasVisibleFilterSpawnCallValue As Boolean = False
  Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Get
      Return _HasVisibleFilterSpawnCallValue
    End Get
    Set(ByVal value As Boolean)
      _HasVisibleFilterSpawnCallValue = value
    End Set
  End Property

  Private _Asset_DispatchLayerStockLocationID As Int32? = Nothing
  Public Property Asset_DispatchLayerStockLocationID() As Int32?
    Get
      Return _Asset_DispatchLayerStockLocationID
    End Get
    Set(ByVal value As Int32?)
      _Asset_DispatchLayerStockLocationID = value

      ' Setting a value such as 7 turns both flags on, because this value is a spawn value and
      ' also a visible filter value.
      If value.HasValue = True Then
        HasSpawnCallValue = True
      End If

      If value.HasValue = True Then
        HasVisibleFilterSpawnCallValue = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Starts as False rather than Nothing. Only an explicit True counts as a spawn value, so setting
  ''' False or Nothing leaves the flag as it was.
  ''' </summary>
  Private _IsAssetTab As Boolean? = False
  Public Property IsAssetTab() As Boolean?
    Get
      Return _IsAssetTab
    End Get
    Set(ByVal value As Boolean?)
      _IsAssetTab = value

      If value.HasValue = True Then
        If value = True Then
          HasSpawnCallValue = True
        End If
      End If
    End Set
  End Property

  Private _StockLocationID As Int32? = Nothing
  Public Property StockLocationID() As Int32?
    Get
      Return _StockLocationID
    End Get
    Set(ByVal value As Int32?)
      _StockLocationID = value

      ' A stock location marks a spawn value only; the visible-filter flag stays as it was.
      If value.HasValue = True Then
        HasSpawnCallValue = True
      End If
    End Set
  End Property

#End Region

End Class
End Namespace

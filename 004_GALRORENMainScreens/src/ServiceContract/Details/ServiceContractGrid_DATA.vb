' Holds one cached data-layer entry for the service contract item grid and one for the file grid,
' each in its own module with the same shape. IsValid is the gate before reusing that entry: False
' when nothing is stored, otherwise checked against the data layer and the clock.
Imports GALROREN.Common.Helpers

Namespace ServiceContract.Details

Friend Module ServiceContractItemGrid_DATA
  Private _CacheItem As Common.DAL.Framework.CacheItem
  Public Property CacheItem As Common.DAL.Framework.CacheItem
    Get
      Return _CacheItem
    End Get
    Set
      _CacheItem = Value
    End Set
  End Property

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    ' A stale entry is cleared here, so later calls return False at the first check until a new
    ' CacheItem is assigned; an expiry equal to the current local time already counts as expired.
    If Not APSV.DataLayer.ServiceContractItem_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
End Module

Friend Module ServiceContractFileGrid_DATA
  Private _CacheItem As Common.DAL.Framework.CacheItem
  Public Property CacheItem As Common.DAL.Framework.CacheItem
    Get
      Return _CacheItem
    End Get
    Set
      _CacheItem = Value
    End Set
  End Property

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False
    If Not APSV.DataLayer.ServiceContractFile.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
End Module


End Namespace

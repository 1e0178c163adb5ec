' Reports whether the service contract grid can reuse its cached data: the shared cache item must
' be set, still held in the data-layer cache, and unexpired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace ServiceContract.List
Module Grid_DATA

  Public Property CacheItem As CacheItem

  Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function


End Module
End Namespace

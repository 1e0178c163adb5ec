' Tracks the shared cache entry for the asset service item list and checks that it still exists
' and has not expired.
Namespace AssetServiceItem.Details
Friend Module Grid_DATA
  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    ElseIf (Not (GALROREN.Common.Helpers.APSV.DataLayer.AssetServiceItem_List.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now) Then
      ' A stale entry is dropped so later checks fail immediately.
      CacheItem = Nothing
      Return False
    End If

    Return True
  End Function
End Module
End Namespace

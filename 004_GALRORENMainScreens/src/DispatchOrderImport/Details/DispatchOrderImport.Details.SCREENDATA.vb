' Holds the cache handle for the dispatch order screen data and checks that it still exists and
' has not expired.
Namespace DispatchOrderImport.Details
Module SCREENDATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    Else
      ' When the cache has gone or has expired, the handle is reset to Nothing and the check
      ' returns False.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace

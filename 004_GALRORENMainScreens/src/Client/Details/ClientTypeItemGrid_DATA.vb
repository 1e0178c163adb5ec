' Holds one shared cache entry for the client type item grid list and reports whether it is still
' usable.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Client.Details
Module ClientTypeItemGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.ClientTypeItem_GridList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' A stale entry is cleared, so later calls return False immediately.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace

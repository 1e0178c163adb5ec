' Holds the grid's cached result and reports whether it is still usable, dropping it once the data
' layer no longer has that cache item or its expiry time has passed.
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_AssetSerialNo.List
Friend Module Grid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If DataLayer.SalesOrderLine_AssetSerialNoList.Item(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now() Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace

' Holds one module-wide cache handle for the SalesOrderLine_MoreWorkReq grid data. IsValid passes
' only if the handle is set, still present in that DataLayer cache and expiring after Date.Now,
' and clears the handle when it is stale.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_MoreWorkReq.List
Module Grid_DATA
    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not DataLayer.SalesOrderLine_MoreWorkReq.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace

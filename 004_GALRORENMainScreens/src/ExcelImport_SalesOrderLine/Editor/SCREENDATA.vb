' Keeps one shared cache entry. IsValid rejects a missing entry, and clears and rejects one the
' data layer no longer holds or whose expiry time has passed.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace ExcelImport_SalesOrderLine.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        If Not APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing

            Return False
        End If

        Return True
    End Function
End Module
End Namespace

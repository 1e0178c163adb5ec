' Holds the cached reference to the grid's list data and reports whether it can be reused; a
' missing, evicted or expired reference fails and is cleared, forcing a reload.
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

    Friend Module Grid_DATA
        Public Property CacheItem As Global.GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace

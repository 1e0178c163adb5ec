' Holds the editor's shared cache item and reports whether it is still usable, dropping it once
' its cache entry is gone or expired.
Imports GALROREN.Common.DAL.Framework
Namespace SalesOrderLine_StockLayerStockLocationID.Editor
Module SCREENDATA

    Property CacheItem As CacheItem

    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Both conditions are always evaluated, and clearing the item makes later calls fail at
        ' the first check.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function


End Module
End Namespace

' Holds the shared cache entry for the grid's list. IsValid returns True only while the data layer
' still holds that entry and it has not expired; otherwise it clears the entry and returns False.
Imports GALROREN.Common.Helpers

Namespace StockLocation_DispatchPallet.List
Module Grid_DATA
#Region "CacheItem"
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If APSV.DataLayer.StockLocation_DispatchPalletList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
#End Region
End Module
End Namespace

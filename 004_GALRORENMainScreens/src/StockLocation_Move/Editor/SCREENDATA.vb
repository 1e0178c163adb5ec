' Keeps one shared cache entry for the screen. IsValid returns True only if the entry is set,
' still exists in StockLocation_SimpleList and has not expired; otherwise it clears the entry and
' returns False.
Imports GALROREN.Common.DAL.Framework

Namespace StockLocation_Move.Editor
    Module SCREENDATA
        Public Property CacheItem as CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= System.DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace

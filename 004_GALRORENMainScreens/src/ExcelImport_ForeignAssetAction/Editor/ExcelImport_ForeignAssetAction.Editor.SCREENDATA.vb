' Keeps one module-wide cache entry for the screen and checks that it is still usable.
Imports GALROREN.Common.DAL.Framework

Namespace ExcelImport_ForeignAssetAction.Editor
    Friend Module SCREENDATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' A missing or expired entry (expiry at or before now) is dropped, so later checks
            ' fail at the first test.
            If GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace

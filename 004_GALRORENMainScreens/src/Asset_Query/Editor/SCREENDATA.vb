' Keeps one shared cache entry and tells callers whether it is still usable, dropping it once its
' cache is gone or past its expiry time.
Imports GALROREN.Common.Helpers

Namespace Asset_Query.Editor
    Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If (Not APSV.DataLayer.Asset_Query.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the entry means later calls return False at the first check without
                ' asking the data layer again.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace

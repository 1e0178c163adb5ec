' Holds one shared cache entry for the contact list grid and reports whether it is still usable.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Client.Details
Module ContactGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Expiry uses <=, so an entry expiring exactly now counts as stale.
        If Not APSV.DataLayer.Contact_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace

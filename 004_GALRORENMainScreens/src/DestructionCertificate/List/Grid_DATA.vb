' Keeps the grid's cache item in shared module state; IsValid fails when the item is unset, gone
' from the list cache or expired, and clears a stale item so later checks fail until a new one is
' set.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.DataLayer.Responses
Imports GALROREN.Common.Helpers
Namespace DestructionCertificate.List
Module Grid_DATA
    Public Property CacheItem As CacheItem
    Public Function IsValid() As Boolean
        'validates check data set in the cache
        If CacheItem Is Nothing Then Return False

        If Not APSV.DataLayer.DestructionCertificate_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace

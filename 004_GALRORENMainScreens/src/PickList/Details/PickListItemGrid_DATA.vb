' Reports whether the pick-list-item grid's cached data can still be reused; a missing, expired or
' no-longer-registered cache entry yields False.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace PickList.Details
    Module PickListItemGrid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid(
        ) As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or evaluates both tests, and clearing the stale entry makes later calls return False
            ' at the Nothing check.
            If Not APSV.DataLayer().PickListItem_List().CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
End Namespace

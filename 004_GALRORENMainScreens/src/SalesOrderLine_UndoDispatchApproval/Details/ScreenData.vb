Namespace SalesOrderLine_UndoDispatchApproval.Details
Module SCREENDATA

    ' Note: We store the cache item one time only (in the form's constructor) and then write data to the
    '         cache many times as we change records. The expiry datetime is updated each time we write to
    '         the cache. The function IsValid() should be called at the beginning of the 
    '         LoadFieldsOnFormData procedure.

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' A missing cache entry or an expiry at or before now both count as stale. Clearing the
        ' reference makes later calls return False without querying.
        If GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            SCREENDATA.CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace

Namespace SalesOrderLine_UndoDispatchApproval.Details
Module SalesOrderLine_UndoDispatchApprovalGrid_DATA

    ' Note: We store the cache item one time only (in the form's constructor) and then write data to the
    '         cache many times as we change pages or edit individual records (ie any time the grid is 
    '         refreshed). The expiry datetime is updated each time we write to the cache.
    '         The function IsValid() should be called at the beginning of the 
    '         LoadFieldsOnFormData procedure.

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only while the grid's cache item is set, still present in the cache and not yet
    ''' expired. Callers reload the grid on False.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' An expiry exactly equal to now already counts as stale. Clearing the reference makes
        ' every later call fail at the Nothing check.
        If GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace

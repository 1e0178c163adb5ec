' Holds the single cached entry for the destruction approval grid; IsValid reports whether it is
' still usable and drops it once its data-layer cache disappears or it expires.
Namespace SalesOrderLine_BatchDestructionApproval.Details
Friend Module Grid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheExists(CacheItem.CacheItemID) = False OrElse Date.Now >= CacheItem.ExpiryDateTime Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function


End Module
End Namespace

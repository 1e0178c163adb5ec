' Keeps one module-wide cache entry for the dispatch approval grid's list query and tells callers
' whether it can still be reused. IsValid fails when nothing is held, and forgets the held entry
' once the data layer no longer has it or its expiry time has been reached.
Imports GALROREN.Common.Helpers.APSV.DataLayer
Namespace SalesOrderLine_DispatchApproval.Details
Friend Module SalesOrderLine_DispatchApprovalGrid_DATA

#Region "VIEW FOR NEW QUERY TO CACHE: - VW_SalesOrderLine_DispatchApproval_LIST"
    Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Property CacheItem() As GALROREN.Common.DAL.Framework.CacheItem
        Get
            Return _CacheItem
        End Get
        Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
            _CacheItem = value
        End Set
    End Property
#End Region

    Public Function IsValid() As Boolean

#Region "VIEW FOR NEW QUERY TO CACHE: - VW_SalesOrderLine_DispatchApproval_LIST"
        If CacheItem Is Nothing Then Return False
        ' This checks the approval list's cache store rather than the dispatch order one, so the
        ' two modules go stale independently.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' The reference is reset so stale data cannot be picked up again, and the next check
            ' fails fast.
            CacheItem = Nothing
            Return False
        End If
#End Region

        Return True

    End Function

End Module
End Namespace

' Holds one module-wide reference to a cache entry for the dispatch order view, shared by every
' caller in the project, and checks whether that entry can still be used. IsValid fails when no
' entry is held, and drops the held entry once the data layer no longer has it or it has expired.
Imports GALROREN.Common.Helpers.APSV.DataLayer


Namespace SalesOrderLine_DispatchApproval.Details
Friend Module SCREENDATA

#Region "VIEW FOR CACHE: - VW_DispatchOrder_SalesOrderLine_LIST"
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

#Region "VIEW FOR CACHE: - VW_DispatchOrder_SalesOrderLine_LIST"
        If CacheItem Is Nothing Then Return False
        ' Expiry uses <=, so an entry whose expiry time equals the current time already counts as
        ' stale.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Clearing the reference makes later calls return False at the first check until a new
            ' CacheItem is assigned.
            CacheItem = Nothing
            Return False
        End If
#End Region

        Return True

    End Function

End Module
End Namespace

' Keeps one cache entry for this screen in a module, so every caller shares the same value, and
' IsValid checks that entry before it is used.
Namespace StockLocation_DispatchOrderProcessing.Editor

Module SCREENDATA

#Region " Private variables "

    Private _CacheItem As Common.DAL.Framework.CacheItem

#End Region

#Region " Public properties "

    Public Property CacheItem As Common.DAL.Framework.CacheItem
        Get
            Return _CacheItem
        End Get
        Set(ByVal value As Common.DAL.Framework.CacheItem)
            _CacheItem = value
        End Set
    End Property

#End Region

    Function IsValid() As Boolean

        ' OrElse stops at Nothing before CacheItemID is read. An entry expiring exactly now counts
        ' as stale, and any failed check clears the shared item.
        If CacheItem Is Nothing OrElse Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheExists(CacheItem.CacheItemID) _
            OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

End Namespace

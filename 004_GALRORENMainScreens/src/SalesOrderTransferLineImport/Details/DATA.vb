' Tracks the cache entries behind an import screen: one module for the screen itself, one for its
' valid-rows grid and one for its invalid-rows grid. Each module keeps a single shared CacheItem
' and an IsValid check with identical logic. They differ only in which data-layer CacheExists they
' query. Every caller in the program reads and resets the same slot.
Namespace SalesOrderTransferLineImport.Details
''' <summary>
''' A stored item is usable only while it is set, still present in the sales-order cache and not yet
''' expired.
''' </summary>
Friend Module SCREENDATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Both tests are evaluated because this uses Or. Either a missing cache entry or an expiry
        ' at or before now clears the slot. Later calls then fail at the Nothing check without
        ' querying the data layer again.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same rule as SCREENDATA, but checked against the valid-import cache.
''' </summary>
Friend Module SalesOrderTransferLine_ValidImportGrid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module

''' <summary>
''' Same rule again, checked against the invalid-import cache.
''' </summary>
Friend Module SalesOrderTransferLine_InvalidImportGrid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace

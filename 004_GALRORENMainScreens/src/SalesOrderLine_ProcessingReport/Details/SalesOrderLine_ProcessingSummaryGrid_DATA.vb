' Keeps one shared cache handle for the summary grid and treats it as usable only while the data
' layer still holds that cache and its expiry time is still in the future.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLine_ProcessingReport.Details

''' <summary>
''' Data Module for SalesOrderLine_ProcessingSummaryList as used by SalesOrderLine_ProcessingDetail Grid.
''' </summary>
''' <remarks></remarks>
Friend Module SalesOrderLine_ProcessingSummaryGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' A failed check also clears the handle, so later calls stop early at the null test above.
        If APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then CacheItem = Nothing : Return False

        Return True

    End Function

End Module

End Namespace

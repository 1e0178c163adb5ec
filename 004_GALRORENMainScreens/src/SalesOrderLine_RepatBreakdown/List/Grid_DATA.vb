' Holds the cache handle for the grid's sales-order-line repat list and checks it with the same
' rule as the filter panel.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLine_RepatBreakdown.List
    Module Grid_DATA

#Region " Public Properties "

        Public Property CacheItem As CacheItem

#End Region

#Region " Public Functions "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            End If

            ' A missing cache ID or an expiry at or before now clears the handle, so the next call
            ' fails at the Nothing check.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

#End Region

    End Module

End Namespace

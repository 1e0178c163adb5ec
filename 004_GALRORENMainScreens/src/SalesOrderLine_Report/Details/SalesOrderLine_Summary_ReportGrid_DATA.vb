' Keeps one shared cache handle for the summary report list. IsValid returns True only when the
' handle is set, still cached and not yet expired; otherwise it clears the handle and returns
' False.
Imports GALROREN.Common
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_Report.Details

    Module SalesOrderLine_Summary_ReportGrid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If (IsNothing(CacheItem)) Then Return False
            If (APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheExists(CacheItem.CacheItemID) = False) OrElse (Date.Compare(CacheItem.ExpiryDateTime, System.DateTime.Now) <= 0) Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

End Namespace

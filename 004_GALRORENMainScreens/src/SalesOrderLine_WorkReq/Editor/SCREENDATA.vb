' Holds module-level cache handles for an editor screen: one main cache item and three optional
' cache items for yes/no combo boxes. IsValid decides whether these handles can still be used. It
' checks the main item first, then each combo item in turn. On the first handle that is missing
' from its data-layer cache or has expired, it sets that handle to Nothing and returns False.
Imports System.Windows.Forms
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace SalesOrderLine_WorkReq.Editor
Module SCREENDATA

    Public Property CacheItem As DAL.Framework.CacheItem

    Public Property CleanAtCheckInYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    Public Property RepairAtCheckInYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem
    Public Property ReverseRepairYNAnswerIDComboBox_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Expiry is inclusive: an item whose ExpiryDateTime equals DateTime.Now counts as expired.
        ' Once cleared, every later call fails at the Nothing check above until a new item is
        ' assigned.
        If Not DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' A combo handle left as Nothing is skipped and never fails validation; only a stale one
        ' does. Checks stop at the first failure, so later handles are not examined or cleared in
        ' that call.
        If Not CleanAtCheckInYNAnswerIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.YNAnswer_YesNo.CacheExists(CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not RepairAtCheckInYNAnswerIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.YNAnswer_YesNo.CacheExists(RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If Not ReverseRepairYNAnswerIDComboBox_CACHEITEM Is Nothing Then
            If Not DataLayer.YNAnswer_YesNo.CacheExists(ReverseRepairYNAnswerIDComboBox_CACHEITEM.CacheItemID) OrElse ReverseRepairYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ReverseRepairYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace

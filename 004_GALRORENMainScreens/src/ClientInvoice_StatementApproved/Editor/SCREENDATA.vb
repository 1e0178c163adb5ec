' Keeps module-level, so process-wide, cache items for the screen's main data and its two combo
' box lookups. IsValid decides whether these items can still be used. The main item is mandatory,
' while a lookup item is checked only when present. Any stale item is reset to Nothing before
' False is returned.
Imports GALROREN.Common.Helpers.ClientInvoice

Namespace ClientInvoice_StatementApproved.Editor
Module SCREENDATA


    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ApprovalMethodIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property StatementApprovedByContactIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Because Or does not short-circuit, CacheExists is called even when the expiry test alone
        ' would fail. With <=, an item whose expiry equals the current time counts as expired.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Clearing a stale lookup item changes the next result. After one False caused by an
        ' expired approval method item, a second call skips it and returns True if the main item
        ' is still valid.
        If ApprovalMethodIDComboBox_CACHEITEM IsNot Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ApprovalMethod.CacheExists(ApprovalMethodIDComboBox_CACHEITEM.CacheItemID) Or ApprovalMethodIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ApprovalMethodIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If StatementApprovedByContactIDComboBox_CACHEITEM IsNot Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheExists(StatementApprovedByContactIDComboBox_CACHEITEM.CacheItemID) Or StatementApprovedByContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StatementApprovedByContactIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace

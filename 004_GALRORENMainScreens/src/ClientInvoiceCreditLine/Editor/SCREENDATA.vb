' Holds the cache handles for the editor's record and for each combo box list. Because these are
' Module properties, they are shared by all code in the process. IsValid checks them in order and
' stops at the first stale one.
Option Explicit On
Option Infer Off
Option Strict On

Namespace ClientInvoiceCreditLine.Editor

  Module SCREENDATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem


    Public Property DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
      ' A missing record cache item means the data is invalid. A combo cache item that is Nothing
      ' is skipped instead.
      If CacheItem Is Nothing Then Return False
      ' An item is stale if the data layer no longer has it or if its expiry time has been
      ' reached. Expiry equal to Now counts as expired. A stale item is cleared so it gets
      ' reloaded.
      If (Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= Date.Now) Then
        CacheItem = Nothing
        Return False
      End If

      ' Because the function returns on the first failure, a stale related-line cache item stays
      ' in place for this call whenever an earlier check has already failed.
      If Not DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM Is Nothing Then
        If (Not GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheExists(DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.CacheItemID)) OrElse (DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If


      If Not RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM Is Nothing Then
        If (Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheExists(RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.CacheItemID)) OrElse (RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module

End Namespace

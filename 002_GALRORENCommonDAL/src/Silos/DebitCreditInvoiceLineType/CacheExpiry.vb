' Clears cached reads that a change to a line type could leave stale: the line-type caches and
' list caches, and the client invoice credit, debit and summary line caches, all reached through
' the shared DataLayer. Both subs clear the same eight lists. API calls them from a Finally, so
' they run after every save or delete whether it succeeded or not.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DebitCreditInvoiceLineType

  Public Class CacheExpiry

    ''' <summary>
    ''' Each list is emptied at once, so the next Get against any of them queries the database
    ''' again.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      'CacheExpiryCode - Managed by Generator
      Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      'CacheExpiryCode - Managed by Generator
      Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
      Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
    End Sub

  End Class

End Namespace

' Empties the cached query results of nine data silos: the nominal code silo and eight whose names
' refer to invoice journals, nominal breakdowns and invoice line types. After this, the next Get
' on any of them goes back to the database. API calls the save routine after every nominal code
' save and the delete routine after every delete, including failed ones, and both routines clear
' the same lists.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.NominalCode

  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
      APSV.DataLayer.ClientInvoiceJournal.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceNominalBreakdown.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.NominalCode.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      APSV.DataLayer.ClientInvoiceJournal.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceNominalBreakdown.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
      APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear()
      APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.NominalCode.CacheItemList.Clear()
    End Sub

  End Class

End Namespace

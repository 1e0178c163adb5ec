Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RemoteServer
''' <summary>
''' Both subs clear the same caches, the remote servers' own and RemoteServer_UpdateScript among
''' them, so after either one every listed cache starts empty.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clearing RemoteServer_UpdateScript leaves its Get no cached entry to reuse, so the next call
  ''' runs the stored procedure again.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' The caches are cleared one at a time in this order, so until the last Clear below has run,
    ' the caches already cleared are empty while the later ones still hold their entries.
    APSV.DataLayer.RemoteServer.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
    APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear()
    APSV.DataLayer.FileRef.CacheItemList.Clear()
    APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
    APSV.DataLayer.ReportFile.CacheItemList.Clear()
    APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
    APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
    APSV.DataLayer.TemplateFile.CacheItemList.Clear()
    ' This is the last step in both subs. Because the two lists match line for line, comparing
    ' them side by side is the quickest check that they have not drifted apart.
    APSV.DataLayer.RemoteServer_UpdateScript.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears exactly the same seventeen caches, in the same order, as ExpireSaveRelatedCache. Any
  ''' cache added to or removed from one sub must be changed in the other as well, or the class rule
  ''' that either sub leaves every listed cache empty no longer holds.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    APSV.DataLayer.RemoteServer.CacheItemList.Clear()
    APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
    APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
    APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear()
    APSV.DataLayer.FileRef.CacheItemList.Clear()
    APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
    APSV.DataLayer.ReportFile.CacheItemList.Clear()
    APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
    APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
    APSV.DataLayer.TemplateFile.CacheItemList.Clear()
    ' This ends the delete list at the same cache as the save list, so both subs finish with
    ' identical coverage.
    APSV.DataLayer.RemoteServer_UpdateScript.CacheItemList.Clear()
  End Sub

End Class
End Namespace

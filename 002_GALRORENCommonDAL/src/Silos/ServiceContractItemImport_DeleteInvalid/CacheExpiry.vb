Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItemImport_DeleteInvalid
    ''' <summary>
    ''' Caches emptied after the delete-invalid run. Unlike the file silo, it clears the valid and
    ''' invalid import lists but leaves FileRef_OrphanList and ServiceContractFile alone.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears all caches that might contain stale data. A stored procedure should be manually added to this method if data is updated in this table in the procedure but the
        ''' table does not appear as a direct target in the procedure and the proc is not already caught elsewhere in here or CacheExpiry classes in SiteMod. This method is called
        ''' when the PROCESS procedure is called to update the table. It should not be deleted but can and should be added to manually if no changes are made to the table through this
        ''' proc.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContractItem_InvalidImport.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()

        End Sub

    End Class

End Namespace

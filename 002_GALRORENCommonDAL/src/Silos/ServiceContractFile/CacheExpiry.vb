Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractFile
    ''' <summary>
    ''' Empties the caches of silos whose results can change when a service contract file link
    ''' changes, so their next read goes to the database.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Clears all caches that might contain stale data. A stored procedure should be manually added to this method if data is saved to this table in the procedure but the
        ''' table does not appear as a direct target in the procedure and the proc is not already caught elsewhere in here or CacheExpiry classes in SiteMod. This method is called
        ''' when the SAVE procedure is called to update the table. It should not be deleted but can and should be added to manually if no changes are made to the table through this
        ''' proc.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each list is emptied whole, so every cached query of these silos reloads, not only
            ' those for the changed contract.
            Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            ' This is the instance held by APSV.DataLayer. An API created separately keeps its own
            ' list, which this call does not touch.
            Common.Helpers.APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears all caches that might contain stale data. A stored procedure should be manually added to this method if data is deleted in this table in the procedure but the
        ''' table does not appear as a direct target in the procedure and the proc is not already caught elsewhere in here or CacheExpiry classes in SiteMod. This method is called
        ''' when the DELETE procedure is called against this table. It should not be deleted but can and should be added to manually if no records are deleted from this table in the proc.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' Same lists as the save path. Keep the two methods in step when either changes.
            Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
        End Sub
    End Class


End Namespace

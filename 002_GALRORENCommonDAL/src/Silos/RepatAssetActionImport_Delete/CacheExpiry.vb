Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetActionImport_Delete

    ''' <summary>
    ''' Lists the caches that deleting an imported action may leave stale.
    ''' </summary>
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()

            ' use this method to expire cache items related to the PROCESS procs

            ' clear the cache items that may be affected by this sp's processing
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
            ' These lists are cleared outright rather than aged out. The next Get on any of them
            ' always queries the database again.
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_InvalidImport.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
            GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()


            ' any other cache expiry code goes here...

        End Sub

    End Class

End Namespace

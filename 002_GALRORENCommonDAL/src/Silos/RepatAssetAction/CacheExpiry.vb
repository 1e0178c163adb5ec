' Empties the cached item lists of the repat-related silos held on APSV.DataLayer, in two fixed
' sets: one used after a save and one used after a delete. The delete set is the save set plus
' FileRef_OrphanList, RepatAssetAction_InvalidImport and RepatAssetAction_ValidImport. Neither
' method reloads any data; each only clears lists.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetAction
''' <summary>
''' Cache Expiry class
'''
''' </summary>

Public Class CacheExpiry

    ''' <summary>
    ''' Clears the twelve caches tied to a save. Each Clear is independent of the others, so their
    ''' order does not matter.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears the same twelve caches as the save method plus three more, fifteen in all. Removing a
    ''' record can therefore also change the cached orphan file references and the import validity
    ''' lists.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        ' This cache is cleared only here and not after a save.
        APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
    End Sub

End Class

End Namespace

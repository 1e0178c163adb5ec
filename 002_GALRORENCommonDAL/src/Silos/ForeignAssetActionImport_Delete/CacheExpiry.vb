' Empties the cache lists of nine DataLayer silos tied to foreign asset imports and sales order
' lines, so their next reads start from an empty cache. Execute in this namespace calls it from
' its Finally block, so it runs whether or not the procedure succeeded.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ForeignAssetActionImport_Delete
''' <summary>
''' due to process related properties having been set after successful execution of one or more processes
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

        'selected processes
        GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetAction_InvalidImport.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.ForeignAssetAction_ValidImport.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()

    End Sub

End Class
End Namespace

' Empties the CacheItemList of five DataLayer caches that the commit procedure affects.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetImport_ValbeTro_Commit
    Public Class CacheExpiry

        ''' <summary>
        ''' Called from the commit API's Finally block, so it runs whether or not the procedure
        ''' succeeded.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            DataLayer.ClientAsset.CacheItemList.Clear()
            DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
            DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
            DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
            DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        End Sub

    End Class
End Namespace

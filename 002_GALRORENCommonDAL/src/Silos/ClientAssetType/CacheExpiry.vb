' Clears the caches that processing a client asset type can leave stale.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetType

  Public Class CacheExpiry

    ''' <summary>
    ''' Called from the Finally of Execute on every outcome; it clears six lists, including
    ''' ClientAssetType_List.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      APSV.DataLayer.Client.CacheItemList.Clear()
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
      APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
    End Sub

  End Class

End Namespace

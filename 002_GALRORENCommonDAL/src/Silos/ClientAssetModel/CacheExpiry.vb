' Empties cached results that a client asset model save or delete can leave stale, covering the
' client lists, this model's own list and the RepatAssetDecision cache.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetModel

  Public Class CacheExpiry

    ''' <summary>
    ''' Called from the Finally of API.Save, so it runs whether or not the save succeeded.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      APSV.DataLayer.Client.CacheItemList.Clear()
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
      APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears the same six lists as the save path and is called from the Finally of API.Delete.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      APSV.DataLayer.Client.CacheItemList.Clear()
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
      APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
    End Sub

  End Class

End Namespace

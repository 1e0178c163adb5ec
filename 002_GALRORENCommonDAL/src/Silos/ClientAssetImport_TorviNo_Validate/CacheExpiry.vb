' Empties the cache lists of nine DataLayer silos, among them both import result silos. This makes
' their next Get query the database instead of returning data from before validation. It is called
' from the Finally block of the Validate API's Execute.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientAssetImport_TorviNo_Validate

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()
    'EXPIRE CACHE
    GALROREN.Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
    ' With the list empty, the next Get finds no item, so MasterData stays Nothing and the
    ' procedure runs again.
    GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetImport_TorviNo_InvalidImport.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.ClientAssetImport_TorviNo_ValidImport.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
  End Sub

End Class

End Namespace

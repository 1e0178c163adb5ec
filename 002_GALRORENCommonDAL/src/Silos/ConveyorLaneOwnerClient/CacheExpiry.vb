Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ConveyorLaneOwnerClient
''' <summary>
''' Save and delete clear the same two lists, this silo's and Config_ConveyorMode's, so neither
''' serves rows loaded before the change.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' DAL CACHING - this will clear relevant cache items related to save
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' DAL CACHING - this will clear relevant cache items related to delete
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    GALROREN.Common.Helpers.APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
    GALROREN.Common.Helpers.APSV.DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear()
  End Sub

End Class
End Namespace

Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' The rows of the Conveyor Outputs tab and the lane list of its lane column.
  ''' </summary>
  Module ConveyorOutputGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
    Public Property ConveyorLaneID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not APSV.DataLayer.ConveyorOutput.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If SCREENDATA.IsStale(ConveyorLaneID_CACHEITEM, APSV.DataLayer.ConveyorLane_List.CacheExists(If(ConveyorLaneID_CACHEITEM?.CacheItemID, 0))) Then ConveyorLaneID_CACHEITEM = Nothing : Return False
      Return True
    End Function

  End Module

End Namespace

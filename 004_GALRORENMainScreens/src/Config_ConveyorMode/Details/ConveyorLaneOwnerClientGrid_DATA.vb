Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' The rows of the Conveyor Lane Owners tab and the lists of its owner and lane columns.
  ''' </summary>
  Module ConveyorLaneOwnerClientGrid_DATA

    ''' <summary>
    ''' Module-level, so one loaded copy of the rows and of each column list serves every open copy
    ''' of the screen; Nothing means not loaded yet, or dropped by IsValid so the next refresh loads
    ''' it again.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
    Public Property OwnerClientID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property ConveyorLaneID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not APSV.DataLayer.ConveyorLaneOwnerClient.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      ' The checks stop at the first stale item, so one call drops at most one of them. A list
      ' never loaded passes 0 as its ID, and SCREENDATA.IsStale returns False for a Nothing item
      ' whatever the existence result says, so an unloaded column list never makes the data
      ' invalid.
      If SCREENDATA.IsStale(OwnerClientID_CACHEITEM, APSV.DataLayer.Client_OwnerList.CacheExists(If(OwnerClientID_CACHEITEM?.CacheItemID, 0))) Then OwnerClientID_CACHEITEM = Nothing : Return False
      ' The lane list is tested only after the owner list has passed. If both are stale, the lane
      ' list is dropped on a later call.
      If SCREENDATA.IsStale(ConveyorLaneID_CACHEITEM, APSV.DataLayer.ConveyorLane_List.CacheExists(If(ConveyorLaneID_CACHEITEM?.CacheItemID, 0))) Then ConveyorLaneID_CACHEITEM = Nothing : Return False
      Return True
    End Function

  End Module

End Namespace

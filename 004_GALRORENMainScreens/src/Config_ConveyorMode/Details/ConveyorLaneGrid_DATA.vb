Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' The rows of the Conveyor Lanes tab, shared by every open copy of the screen.
  ''' </summary>
  Module ConveyorLaneGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not APSV.DataLayer.ConveyorLane_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace

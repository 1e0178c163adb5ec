Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' The lists behind the Conveyor Outputs tab's mode and stock cage filters. Written after
  ''' Stocktake.Details' TAB_MOVEMENT_FILTER_DATA.
  ''' </summary>
  Module TAB_CONVEYOROUTPUT_FILTER_DATA

    Public Property ConveyorModeID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property StockCageStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' Only a read-write filter needs its list loaded and current.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If fields.ConveyorOutput_ConveyorModeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        If ConveyorModeID_CACHEITEM Is Nothing OrElse SCREENDATA.IsStale(ConveyorModeID_CACHEITEM, APSV.DataLayer.ConveyorMode.CacheExists(ConveyorModeID_CACHEITEM.CacheItemID)) Then
          ConveyorModeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
        If StockCageStockLocationID_CACHEITEM Is Nothing OrElse SCREENDATA.IsStale(StockCageStockLocationID_CACHEITEM, APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheExists(StockCageStockLocationID_CACHEITEM.CacheItemID)) Then
          StockCageStockLocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module

End Namespace

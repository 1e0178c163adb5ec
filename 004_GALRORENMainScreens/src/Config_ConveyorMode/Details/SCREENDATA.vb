Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

  ''' <summary>
  ''' The saved conveyor settings row and the lists behind the settings combos. Module members, so
  ''' one copy serves every open copy of the screen. Written after Stocktake.Details' SCREENDATA.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
    Public Property ConveyorModeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property DispatchPickStockCageStockLocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing
    Public Property DispatchPickDispatchOrderIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' False when the settings row is not loaded or has expired, or when a loaded combo list has
    ''' expired; the stale item is dropped so the next refresh loads it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not APSV.DataLayer.Config_ConveyorMode.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If IsStale(ConveyorModeIDComboBox_CACHEITEM, APSV.DataLayer.ConveyorMode.CacheExists(If(ConveyorModeIDComboBox_CACHEITEM?.CacheItemID, 0))) Then ConveyorModeIDComboBox_CACHEITEM = Nothing : Return False
      If IsStale(PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM, APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheExists(If(PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM?.CacheItemID, 0))) Then PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM = Nothing : Return False
      If IsStale(DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM, APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheExists(If(DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM?.CacheItemID, 0))) Then DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM = Nothing : Return False
      If IsStale(DispatchPickStockCageStockLocationIDComboBox_CACHEITEM, APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheExists(If(DispatchPickStockCageStockLocationIDComboBox_CACHEITEM?.CacheItemID, 0))) Then DispatchPickStockCageStockLocationIDComboBox_CACHEITEM = Nothing : Return False
      If IsStale(StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM, APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheExists(If(StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM?.CacheItemID, 0))) Then StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM = Nothing : Return False
      If IsStale(DispatchPickDispatchOrderIDComboBox_CACHEITEM, APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheExists(If(DispatchPickDispatchOrderIDComboBox_CACHEITEM?.CacheItemID, 0))) Then DispatchPickDispatchOrderIDComboBox_CACHEITEM = Nothing : Return False
      Return True
    End Function

    ''' <summary>
    ''' A list never loaded is not stale; a loaded one is when its cache is gone or has expired.
    ''' </summary>
    Friend Function IsStale(item As Common.DAL.Framework.CacheItem, exists As Boolean) As Boolean
      Return item IsNot Nothing AndAlso (Not exists OrElse item.ExpiryDateTime <= Date.Now)
    End Function

  End Module

End Namespace

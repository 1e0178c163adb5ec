' Empties fifteen data-layer caches so that later reads of dispatch orders, their files, asset
' events, orphaned file references and stock-location pallet and item views go back to the
' database. Both methods are shared and keep no state. Each clears the same fifteen caches through
' APSV.DataLayer, in the same order. Callers choose one by the kind of write that just happened,
' not by what it clears. Nothing here reloads data; the next query against each cache fills it
' again.
Imports GALROREN.Common.DAL.Silos.AssetEvent
Imports GALROREN.Common.DAL.Silos.DispatchOrder
Imports GALROREN.Common.DAL.Silos.DispatchOrder_ByDispatchLoadID
Imports GALROREN.Common.DAL.Silos.DispatchOrder_DispatchList
Imports GALROREN.Common.DAL.Silos.DispatchOrder_List
Imports GALROREN.Common.DAL.Silos.DispatchOrder_SimpleList
Imports GALROREN.Common.DAL.Silos.FileRef_OrphanList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPallet
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletIsCompleteOrClosedList
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletLabel
Imports GALROREN.Common.DAL.Silos.StockLocation_DispatchPalletList
Imports GALROREN.Common.DAL.Silos.StockLocation_ItemList
Imports GALROREN.Common.DAL.Silos.StockLocation_ItemReportList
Imports GALROREN.Common.DAL.Silos.StockLocation_Summary
Imports GALROREN.Common.DAL.Helpers.Extensions
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrderFile

  Public Class CacheExpiry
    ''' <summary>
    ''' Call after a dispatch order file is saved; any cache left off this list could keep serving
    ''' rows from before the save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      APSV.DataLayer.AssetEvent.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
      APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear
      APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
    End Sub

    ''' <summary>
    ''' Clears exactly the same caches as the save path after a delete, so a cache added to one
    ''' method should also go in the other to keep both writes consistent.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      APSV.DataLayer.AssetEvent.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear
      APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear
      APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear
      APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear
      APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear
      APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear
    End Sub
  End Class


End Namespace

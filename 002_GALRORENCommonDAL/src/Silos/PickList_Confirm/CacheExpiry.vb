Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickList_Confirm
''' <summary>
''' Data Access Layer (DAL) for the expiry of master data related to the process [usp_ProcessPickList_Confirm]
''' NOTE:
''' 1. It is strongly recommended to override this class definition in the application layer for more specific control of cache expiry.
''' 2. To avoid breaking changes when regenerating code, do not change this file. Rather, create new file(s) and override instead.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears every cached pick list, pick list item and stock location movement view, not just the
    ''' entries for one PickListID. This runs from the Finally in Execute, so it happens after
    ''' failed calls as well.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear
        GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear
    End Sub

End Class

End Namespace

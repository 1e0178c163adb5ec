Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBUser_SqlLoginAgentPassword
    Public Class CacheExpiry
        ''' <summary>
        ''' Empties the cache lists of the listed DataLayer silos, so the next read from each of
        ''' them has to query again. DBUser_TwoFactorAccessCodeRequest.API.Execute calls this in its
        ''' Finally block, so it runs whether or not the procedure succeeded.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Clear drops every entry no matter its expiry time or flag. This differs from the
            ' expiry-only sweep in DBUser_SQLServerList.API.Get.
            APSV.DataLayer.AssetStatus.CacheItemList.Clear()

            APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()

            APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()

            APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()

            APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()

            APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()

            APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()

            APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()

            APSV.DataLayer.DBUser.CacheItemList.Clear()

            APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()

            APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()

            APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()

            APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()

            APSV.DataLayer.DBUser_List.CacheItemList.Clear()

            APSV.DataLayer.DBUser_Options.CacheItemList.Clear()

            ' With this list empty, the next DBUser_SQLServerList.API.Get finds no match and runs
            ' usp_Permissions_GetDBUser_SQLServerList again.
            APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()

            APSV.DataLayer.Permissions.CacheItemList.Clear()

            APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()

            APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()

            ' Clearing this list means the next read of it also goes back to the database.
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        End Sub
    End Class
End Namespace

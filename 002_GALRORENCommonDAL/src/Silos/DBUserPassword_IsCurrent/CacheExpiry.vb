Imports GALROREN.Common.Helpers

Namespace Silos.DBUserPassword_IsCurrent
''' <summary>
''' Lists the caches that must be dropped after the password check runs.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

  ''' <summary>
  ''' Empties each listed cache completely, without regard to key. It is called from Execute's
  ''' Finally block, so it runs on both success and failure. A cache left off this list is not
  ''' cleared by this call.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' The clears run one after another with no error handling here, so an exception from any one
    ' leaves the caches named after it uncleared. Because the caller runs this from a Finally
    ' block, such an exception would replace any exception already leaving Execute.
    Helpers.Extensions.Clear(APSV.DataLayer.AssetStatus.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_SimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList)
    ' Nothing here looks at what the check changed or whether it succeeded, so these asset,
    ' movement, sales-order line and stock lists are emptied on every run.
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeAsset_FullList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StocktakeItem_FullList.CacheItemList)
    ' From here on the calls target the user, permission, SQL login and session caches; with the
    ' block above, 28 caches are emptied on each call.
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_DALSecurity.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_Options.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DBUser_SQLServerList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.Permissions.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SQLUser_Invalid.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.SQLUser_Missing.CacheItemList)
    ' Each CacheItemList is reached through its type name rather than an instance, so the clear is
    ' seen by every reader of that type's cache, not only the code path that ran the check.
    Helpers.Extensions.Clear(APSV.DataLayer.UnauthorisedSession.CacheItemList)

  End Sub

#End Region

End Class
End Namespace

' Holds cached lookup data for three filter combo boxes and checks whether it can still be used. A
' check applies only to a combo box whose current permission is NoAccess. Its cache item must be
' set, must still exist in its data-layer cache and must not have expired. Otherwise the stale
' item is cleared and the check fails.
Namespace DispatchOrderStockLocation_StockCageFull.List
  Module FILTER_PANEL_DATA
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing
    Public Property DispatchOrderPriorityID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing
    Public Property StockLocationStockLocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing
    Public Function IsValid(ByVal fields As Fields) As Boolean
      If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
        If LocationID_CACHEITEM Is Nothing Then Return False
        ' Because the Nothing check returns first, CacheItemID is never read from a missing item.
        ' "Or" does not short-circuit, so both the existence test and the expiry test always run.
        ' An item counts as expired at the exact moment of its expiry time.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          LocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.DispatchOrderPriorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
        If DispatchOrderPriorityID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrderPriority.CacheExists(DispatchOrderPriorityID_CACHEITEM.CacheItemID) Or DispatchOrderPriorityID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          DispatchOrderPriorityID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If fields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
        If StockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
        If Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) Or StockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          StockLocationStockLocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      ' If no combo box is set to NoAccess, this returns True even when all three items are
      ' Nothing.
      Return True

    End Function

  End Module
End Namespace

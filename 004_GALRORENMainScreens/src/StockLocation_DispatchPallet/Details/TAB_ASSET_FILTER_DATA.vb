' Validates the asset tab's filter by checking the cache entry that feeds its dispatch-layer
' stock-location combo box.
Namespace StockLocation_DispatchPallet.Details
Module TAB_ASSET_FILTER_DATA
  Public Property DispatchLayerStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean

    ' Without full control over the filter combo box, the combo's cache entry is not needed, so
    ' the filter counts as valid even when the entry is Nothing.
    If fields.Asset_DispatchLayerStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.FullControl Then
      Return True
    Else
      If DispatchLayerStockLocationID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheExists(DispatchLayerStockLocationID_CACHEITEM.CacheItemID) = False Or DispatchLayerStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        DispatchLayerStockLocationID_CACHEITEM = Nothing
        Return False
      Else
        Return True
      End If
    End If

  End Function
End Module
End Namespace

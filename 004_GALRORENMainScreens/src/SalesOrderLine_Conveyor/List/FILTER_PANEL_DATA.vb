' Keeps cache items for the asset type, asset model and manufacturer filter lists, and checks
' whether they can still be reused. IsValid only checks a combo box whose permission is ReadOnly.
' For each such combo, the cache item must be set, still exist in the matching data layer cache,
' and not be expired. A stale item is cleared, so every later check fails until a caller assigns a
' new one. Combos with other permission types never cause a False result.
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_Conveyor.List
Friend Module FILTER_PANEL_DATA

  Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property AssetModelID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ManufacturerID_CACHEITEM As Common.DAL.Framework.CacheItem


  Public Function IsValid(fields As Fields) As Boolean
    If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If AssetTypeID_CACHEITEM Is Nothing Then
        Return False
      End If
      ' An item whose ExpiryDateTime equals the current time already counts as expired.
      If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If AssetModelID_CACHEITEM Is Nothing Then
        Return False
      End If
      If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetModelID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If ManufacturerID_CACHEITEM Is Nothing Then
        Return False
      End If
      If Not APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ManufacturerID_CACHEITEM = Nothing
        Return False
      End If
    End If


    ' Reached when no ReadOnly combo has a missing or stale item.
    Return True
  End Function

End Module
End Namespace

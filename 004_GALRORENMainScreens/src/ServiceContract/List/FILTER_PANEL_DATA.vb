' Decides whether the cached lists behind the client, service type and asset type filter combos
' can be reused. Only ReadOnly combos are checked: each needs its shared module-level cache item
' set, still held in its data-layer cache, and unexpired; otherwise that item is cleared and False
' is returned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace ServiceContract.List
Module FILTER_PANEL_DATA

  Public Property ClientID_CACHEITEM As CacheItem
  Public Property ServiceTypeID_CACHEITEM As CacheItem
  Public Property AssetTypeID_CACHEITEM As CacheItem

  ''' <summary>
  ''' Returns at the first failing combo, so the cache items of later combos are left untouched.
  ''' </summary>
  Function IsValid(fields As Fields) As Boolean

    If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If ClientID_CACHEITEM Is Nothing Then Return False
      ' Expiry uses <=, so an item expiring at 10:00 is already invalid when checked at 10:00.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ClientID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If fields.ServiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If ServiceTypeID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceType.CacheExists(ServiceTypeID_CACHEITEM.CacheItemID) Or ServiceTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ServiceTypeID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If AssetTypeID_CACHEITEM Is Nothing Then Return False
      If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        AssetTypeID_CACHEITEM = Nothing
        Return False
      End If

    End If

    Return True
  End Function
End Module
End Namespace

' Module-level state and a validity check for the cached lookup lists behind the ClientAsset
' summary filter panel's four combo boxes (client, asset type, asset model, manufacturer). Each
' property holds the cache item last loaded for one combo. IsValid is called with the panel's
' fields and tests every combo whose permission is Full against its matching data-layer cache. It
' returns False at the first missing or stale item, which tells the caller the lists need
' reloading.
Imports GALROREN.Main.Screens.ClientAsset_Summary.List.Fields

Namespace ClientAsset_Summary.List
    Friend Module FILTER_PANEL_DATA
        Public Property ClientID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Public Property AssetModelID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ManufacturerID_CACHEITEM() As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid(filterFields As Fields) As Boolean
            ' Combos below Full permission are skipped, so their cache item may be Nothing without
            ' failing validation.
            If filterFields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                If ClientID_CACHEITEM Is Nothing Then Return False
                ' `Or` does not short-circuit, so the expiry is read even when CacheExists already
                ' returned False; the item is known to be non-null here. An expiry equal to the
                ' current time counts as expired because of `<=`.
                If GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) = False Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' The stale item is cleared so the next call fails at the Nothing check.
                    ' Returning here leaves the remaining combos unchecked and their items
                    ' untouched.
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If filterFields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If filterFields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                If AssetModelID_CACHEITEM Is Nothing Then Return False
                If GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If filterFields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                If ManufacturerID_CACHEITEM Is Nothing Then Return False
                If GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) = False Or ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ManufacturerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every Full-permission combo has a live, unexpired cache item.
            Return True
        End Function
    End Module
End Namespace

' Keeps the cache handles behind the four filter-panel combo boxes as shared module state and
' decides whether they can still be used. IsValid checks the combos in a fixed order: owner
' client, asset type, asset model, then action text. For each combo the user may edit (RW
' permission), the matching handle must be set, still present in its data-layer cache and not past
' its expiry. The first failing handle is cleared and the check stops with False, so handles later
' in the order are left as they are.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_UpdateOwnerClient.Details

    Module FILTER_PANEL_DATA

#Region "Filter By Data"
        Public Property OwnerClientID_CACHEITEM As CacheItem
        Public Property AssetTypeID_CACHEITEM As CacheItem
        Public Property AssetModelID_CACHEITEM As CacheItem
        Public Property RepatAssetActionTextID_CACHEITEM As CacheItem
#End Region

        ''' <summary>
        ''' Combos without RW permission are skipped entirely, so a Nothing or expired handle for
        ''' them never makes this return False.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RW Then
                ' An expiry equal to the current time already counts as expired, because the test
                ' is less-than-or-equal.
                If OwnerClientID_CACHEITEM Is Nothing OrElse
                        Not APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID) OrElse
                        OwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ' Clearing the stale handle means later calls fail at the Nothing test until a
                    ' fresh handle is assigned.
                    OwnerClientID_CACHEITEM = Nothing
                    Return False

                End If
            End If
            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RW Then
                If AssetTypeID_CACHEITEM Is Nothing OrElse
                        Not APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) OrElse
                        AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    AssetTypeID_CACHEITEM = Nothing
                    Return False

                End If
            End If
            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RW Then
                If AssetModelID_CACHEITEM Is Nothing OrElse
                        Not APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheExists(AssetModelID_CACHEITEM.CacheItemID) OrElse
                        AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    AssetModelID_CACHEITEM = Nothing
                    Return False

                End If
            End If
            If fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.RW Then
                If RepatAssetActionTextID_CACHEITEM Is Nothing OrElse
                        Not APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheExists(RepatAssetActionTextID_CACHEITEM.CacheItemID) OrElse
                        RepatAssetActionTextID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    RepatAssetActionTextID_CACHEITEM = Nothing
                    Return False

                End If
            End If

            Return True

        End Function

    End Module

End Namespace

' Keeps the cached lookup items behind four filter combo boxes in module-level properties, so
' every caller in the program sees and replaces the same instances. IsValid reports whether those
' items can still be used. It inspects only combo boxes whose current permission is Editable, and
' for each of those it requires an item that is not Nothing, whose entry still exists in its
' data-layer cache and has not expired. A failed check clears that property so the item has to be
' loaded again, then returns at once, leaving later items untouched.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Controls.Screens
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details


    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Shared by all callers; IsValid sets it to Nothing once its cache entry is gone or
        ''' expired.
        ''' </summary>
        Public Property ConsignmentClientID_CACHEITEM As DAL.Framework.CacheItem
        Public Property AssetTypeID_CACHEITEM As DAL.Framework.CacheItem
        Public Property AssetModelID_CACHEITEM As DAL.Framework.CacheItem
        Public Property RepatAssetActionTextID_CACHEITEM As DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean


            'Check if the global ConsignmentClientID_CACHEITEM object is valid
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                ' An editable combo box with no cached item fails validation; a combo box with any
                ' other permission is skipped entirely, so its item may be Nothing.
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides, which is harmless here because the item is known not to
                ' be Nothing; an expiry equal to the current time already counts as expired.
                If Not DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if the global AssetTypeID_CACHEITEM object is valid
            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                If AssetTypeID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.AssetType_RepatAssetDecisionInProgress.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if the global AssetModelID_CACHEITEM object is valid
            If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                If AssetModelID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    AssetModelID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if the global RepatAssetActionTextID_CACHEITEM object is valid
            If fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                If RepatAssetActionTextID_CACHEITEM Is Nothing Then Return False
                If Not DataLayer.SalesOrderLine_RepatAssetActionText.CacheExists(RepatAssetActionTextID_CACHEITEM.CacheItemID) Or RepatAssetActionTextID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    RepatAssetActionTextID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function


    End Module

End Namespace

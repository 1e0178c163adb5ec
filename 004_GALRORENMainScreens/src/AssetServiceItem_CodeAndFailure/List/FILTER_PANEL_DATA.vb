' Tracks the cached lookup lists behind eight filter combo boxes and decides whether they can
' still be used. Each list has a module-level CacheItem property, so its value is shared by every
' caller and outlives a single screen. IsValid checks the filters one after another, and only
' checks those whose combo box currently has View permission. A filter's entry is accepted only if
' it is set, its ID still exists in the matching DataLayer cache, and it has not expired. The
' first filter that fails makes IsValid return False, so the filters after it are not checked on
' that call.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.OverloadingExt
Imports RalnoRo.WinForms.Security

Namespace AssetServiceItem_CodeAndFailure.List
Friend Module FILTER_PANEL_DATA

#Region " DATA VARIABLES "

    ''' <summary>
    ''' Each property holds the handle for one combo box's list; IsValid resets a property to
    ''' Nothing once its cache entry is gone or expired.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem
    Public Property ServiceContractID_CACHEITEM As CacheItem
    Public Property ServiceItemTypeID_CACHEITEM As CacheItem
    Public Property FailureCategoryID_CACHEITEM As CacheItem
    Public Property RepairSuccessYNAnswerID_CACHEITEM As CacheItem
    Public Property FilterAssetServiceItemStatusID_CACHEITEM As CacheItem

#End Region

#Region " IsValid "

    ''' <summary>
    ''' Returns True only when every View-permission filter has a live cache entry. Filters with any
    ''' other permission type are skipped, so if none has View, the result is True.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        ' This check uses equality, so only the exact View permission type causes this filter's
        ' cache to be checked.
        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (ConsignmentClientID_CACHEITEM Is Nothing) Then Return False
            ' Or is not short-circuiting, so the expiry is read even when the cache lookup has
            ' already failed; that is harmless because the item was checked for Nothing just
            ' above. An expiry exactly equal to Date.Now already counts as stale.
            If (DataLayer.Client_OwnerList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False) _
            Or (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                ' Clearing the stale handle makes later calls stop at the Nothing check above,
                ' without querying the data layer again.
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (AssetTypeID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False) _
            Or (AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (AssetModelID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False) _
            Or (AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (ServiceContractID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) = False) _
            Or (ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ServiceItemTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (ServiceItemTypeID_CACHEITEM Is Nothing) Then Return False
            ' This block follows the same pattern, but checks the cache of
            ' DataLayer.ServiceItemType rather than a "_List" or "_SimpleList" cache.
            If (DataLayer.ServiceItemType.CacheExists(ServiceItemTypeID_CACHEITEM.CacheItemID) = False) _
            Or (ServiceItemTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                ServiceItemTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (FailureCategoryID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.FailureCategory_List.CacheExists(FailureCategoryID_CACHEITEM.CacheItemID) = False) _
            Or (FailureCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                FailureCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (RepairSuccessYNAnswerID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.YNAnswer_PassFail.CacheExists(RepairSuccessYNAnswerID_CACHEITEM.CacheItemID) = False) _
            Or (RepairSuccessYNAnswerID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                RepairSuccessYNAnswerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
            If (FilterAssetServiceItemStatusID_CACHEITEM Is Nothing) Then Return False
            If (DataLayer.AssetServiceItemStatus.CacheExists(FilterAssetServiceItemStatusID_CACHEITEM.CacheItemID) = False) _
            Or (FilterAssetServiceItemStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) _
            Then
                FilterAssetServiceItemStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' True is reached only when no checked filter returned early.
        Return True
    End Function

#End Region

End Module
End Namespace

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ProcessingReport.Details

''' <summary>
''' Being a Module, its properties are shared by every caller, so the cache items persist between
''' calls to IsValid, and clearing one affects all readers.
''' </summary>
Friend Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Each property pairs with one filter combo box in Fields and one data-layer cache. IsValid
    ''' resets a stale property to Nothing, and it then reports False until the property is set
    ''' again.
    ''' </summary>
    Public Property ConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ServiceTypeID_CACHEITEM As CacheItem
    Public Property ServiceContractID_CACHEITEM As CacheItem
    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Only filter combo boxes whose permission is IsVisible are checked. A hidden filter never
    ''' makes this return False, whatever its cache item holds.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsVisible Then
            ' A Nothing entry fails without touching the other entries and stays Nothing, so every
            ' later call returns False here while this filter is visible.
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            ' A missing or stale entry is set to Nothing before returning. The first failure
            ' returns at once, so entries further down are not checked or cleared until a later
            ' call.
            If APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then ConsignmentClientID_CACHEITEM = Nothing : Return False
        End If

        If fields.ServiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsVisible Then
            If ServiceTypeID_CACHEITEM Is Nothing Then Return False
            ' Or does not short-circuit, so the expiry is read even when the cache is missing, and
            ' the line above has already ruled out Nothing. Because expiry uses <=, an item
            ' expiring at 10:00:00 is already stale when checked at exactly 10:00:00.
            If APSV.DataLayer.ServiceType.CacheExists(ServiceTypeID_CACHEITEM.CacheItemID) = False Or ServiceTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then ServiceTypeID_CACHEITEM = Nothing : Return False
        End If

        If fields.ServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsVisible Then
            If ServiceContractID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) = False Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then ServiceContractID_CACHEITEM = Nothing : Return False
        End If

        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsVisible Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then AssetTypeID_CACHEITEM = Nothing : Return False
        End If

        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsVisible Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) = False Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then AssetModelID_CACHEITEM = Nothing : Return False
        End If

        ' This is also reached when no filter is visible, so a user without any visible filters
        ' always validates.
        Return True

    End Function

End Module

End Namespace

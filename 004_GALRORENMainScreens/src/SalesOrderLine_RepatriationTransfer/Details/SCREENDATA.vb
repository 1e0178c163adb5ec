' Holds the cache handles that a sales-order-line repatriation transfer details screen keeps
' between loads, and decides whether each handle can still be used. SCREENDATA tracks one handle
' for the sales order, Grid_DATA one for the line list, and FILTER_PANEL_DATA one for each filter
' combo box. Each IsValid asks the matching data-layer list whether the cached entry still exists
' and whether its expiry has passed. When either check fails, it clears the handle, so the
' property reads Nothing until something assigns a fresh one.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework


Namespace SalesOrderLine_RepatriationTransfer.Details
Module SCREENDATA

#Region "SalesOrder"
    ''' <summary>
    ''' Nothing until it is assigned, and reset to Nothing by IsValid once the data layer no longer
    ''' holds the entry or the entry has expired.
    ''' </summary>
    Public Property CacheItem() As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An item is stale if SalesOrder no longer reports its ID or its expiry is at or before
        ' the current time. For example, an expiry of 10:00 checked at 10:00 counts as expired.
        If Not (APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID)) Or
        CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the handle here means later calls return False at the Nothing test without
            ' querying the data layer again.
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
#End Region

#Region "GRID SCREENDATA"

End Module

Module Grid_DATA

#Region "SalesOrderLine_RepatriationTransferList"
    ''' <summary>
    ''' This cache entry is separate from SCREENDATA.CacheItem: the line list keeps its own and is
    ''' checked against SalesOrderLine_RepatriationTransferList rather than SalesOrder.
    ''' </summary>
    Public Property CacheItem() As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not (APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheExists(CacheItem.CacheItemID)) Or
        CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
#End Region


End Module

Module FILTER_PANEL_DATA

#Region "OwnerClient"
    ''' <summary>
    ''' Each of these properties holds the cache item for the list behind one filter combo box, and
    ''' IsValid below checks each one against its own data-layer list.
    ''' </summary>
    Public Property OwnerClientID_CACHEITEM() As CacheItem
#End Region

#Region "ConsignmentClient"
    Public Property ConsignmentClientID_CACHEITEM() As CacheItem
#End Region

#Region "Location"
    Public Property LocationID_CACHEITEM() As CacheItem
#End Region

#Region "FilterAssetStatus"
    Public Property FilterAssetStatusID_CACHEITEM() As CacheItem
#End Region

#Region "AssetType"
    Public Property AssetTypeID_CACHEITEM() As CacheItem
#End Region

#Region "AssetModel"
    Public Property AssetModelID_CACHEITEM() As CacheItem
#End Region

#Region "Manufacturer"
    Public Property ManufacturerID_CACHEITEM() As CacheItem
#End Region

#Region "CurrentServiceContract"
    Public Property CurrentServiceContractID_CACHEITEM() As CacheItem
#End Region

#Region "CriticalFailureCategory"
    Public Property CriticalFailureCategoryID_CACHEITEM() As CacheItem
#End Region

    ''' <summary>
    ''' Checks the filter caches in a fixed order: owner client, consignment client, location, asset
    ''' status, asset type, model, manufacturer, service contract, failure category. It returns
    ''' False at the first one that fails, so only that one is cleared and the ones after it are not
    ''' examined. A combo box whose permission is anything other than EnabledReadWrite is skipped,
    ''' so its cache may be Nothing and still pass. For example, with only Location read-write, a
    ''' Nothing OwnerClientID_CACHEITEM does not affect the result.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If OwnerClientID_CACHEITEM Is Nothing Then Return False
            ' The owner and consignment client combos both draw from Client_SimpleList, but each
            ' keeps its own cache item and is checked on its own.
            If Not (APSV.DataLayer.Client_SimpleList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID)) Or
            OwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OwnerClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID)) Or
            ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID)) Or
            LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterAssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If FilterAssetStatusID_CACHEITEM Is Nothing Then Return False
            ' The asset status filter is checked against the AssetStatus list, not a simple-list
            ' variant like the client, type and model filters.
            If Not (APSV.DataLayer.AssetStatus.CacheExists(FilterAssetStatusID_CACHEITEM.CacheItemID)) Or
            FilterAssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterAssetStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) Or
            AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) Or
            AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID)) Or
            ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.CurrentServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If CurrentServiceContractID_CACHEITEM Is Nothing Then Return False
            If Not (APSV.DataLayer.ServiceContract_SimpleList.CacheExists(CurrentServiceContractID_CACHEITEM.CacheItemID)) Or
            CurrentServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CurrentServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.CriticalFailureCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledReadWrite Then
            If CriticalFailureCategoryID_CACHEITEM Is Nothing Then Return False
            ' The critical failure category filter is checked against FailureCategory_List.
            If Not (APSV.DataLayer.FailureCategory_List.CacheExists(CriticalFailureCategoryID_CACHEITEM.CacheItemID)) Or
            CriticalFailureCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CriticalFailureCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when every read-write combo has a cache item that still exists and has not
        ' expired.
        Return True
    End Function

End Module
#End Region
End Namespace

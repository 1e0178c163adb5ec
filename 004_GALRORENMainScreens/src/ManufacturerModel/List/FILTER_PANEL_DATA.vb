' Tracks the cached lookup lists behind three filter combo boxes and decides whether they can be
' reused. It also defines a parameter object that records filter values passed in when the list
' screen is spawned. IsValid checks each combo the user may access, in the order type, model,
' manufacturer. It drops any stale entry it finds, so the caller must reload. SpawnParameters
' raises its flags whenever a non-null ID is assigned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Security

Namespace ManufacturerModel.List
Friend Module FILTER_PANEL_DATA

    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem
    Public Property ManufacturerID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns False as soon as an accessible combo has no cached item, or its item is no longer
    ''' held by its data layer, or its expiry time is at or before now. Combos without AllowAccess
    ''' are not checked at all. Because the check stops at the first failure, a later stale item is
    ''' cleared only on a later call.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.AllowAccess Then
            If AssetTypeID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.AllowAccess Then
            If AssetModelID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.AllowAccess Then
            If ManufacturerID_CACHEITEM Is Nothing Then Return False
            If Not APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module

    Public Class SpawnParameters
        Implements Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetModelID As Integer? = Nothing
        Public Property AssetModelID As Integer?
            Get
                Return _AssetModelID
            End Get
            Set(ByVal value As Integer?)
                _AssetModelID = value
                ' Setting a value only ever turns both flags on. Assigning Nothing, even after a
                ' non-null value, leaves the flags as they were.
                If Not _AssetModelID Is Nothing Then HasSpawnCallValue = True
                If Not _AssetModelID Is Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Private _AssetTypeID As Integer? = Nothing
        Public Property AssetTypeID As Integer?
            Get
                Return _AssetTypeID
            End Get
            Set(ByVal value As Integer?)
                _AssetTypeID = value
                If Not _AssetTypeID Is Nothing Then HasSpawnCallValue = True
                If Not _AssetTypeID Is Nothing Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
    End Class

End Namespace

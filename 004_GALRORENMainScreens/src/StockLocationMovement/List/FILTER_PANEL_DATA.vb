' Keeps the cache handles behind the stock location movement list's filter combo boxes and decides
' whether they can still be used. Each property holds the CacheItem for one filter. IsValid reads
' the permission type of the matching combo box on a Fields object, and only for boxes in
' CacheList mode it requires that handle to be set, still present in its DataLayer cache and not
' yet expired. A handle that fails is reset to Nothing, so the caller gets False and must supply a
' fresh one before the check can pass.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace StockLocationMovement.List

    ''' <summary>
    ''' Because this is a Module, these properties are shared by every instance of the screen in the
    ''' process, so replacing or clearing a handle affects all of them.
    ''' </summary>
    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' IsValid reads and clears these handles, and each one is checked against the DataLayer
        ''' list named in its check. FromLocationID and ToLocationID are both checked against
        ''' DataLayer.Location, and both stock location handles against
        ''' StockLocation_StockLocationList.
        ''' </summary>
        Public Property MovementTypeID_CACHEITEM As CacheItem
        Public Property ItemStockLocationTypeID_CACHEITEM As CacheItem
        Public Property FromLocationID_CACHEITEM As CacheItem
        Public Property FromStockLocationStockLocationID_CACHEITEM As CacheItem
        Public Property ToLocationID_CACHEITEM As CacheItem
        Public Property ToStockLocationStockLocationID_CACHEITEM As CacheItem
        Public Property ConsignmentClientID_CACHEITEM As CacheItem
        Public Property StockCageOwnerClientID_CACHEITEM As CacheItem
        Public Property AddedByUID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when every combo box in CacheList mode has a live handle. Boxes in any
        ''' other permission mode are not checked, so their handles may be Nothing. The checks run
        ''' in a fixed order and stop at the first failure, so a stale handle further down is only
        ''' cleared on a later call once the earlier ones pass.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            ' The cast to BaseControl is needed to reach ControlPermissions, and CType throws
            ' InvalidCastException if the combo box is not a BaseControl.
            If CType(fields.MovementTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If MovementTypeID_CACHEITEM Is Nothing Then Return False
                ' VB's Or does not short-circuit, so CacheExists is always called and
                ' ExpiryDateTime always read. Because the test is <=, an item whose expiry equals
                ' the current time already counts as expired, e.g. 10:00:00 checked at 10:00:00.
                If DataLayer.MovementType_SimpleList.CacheExists(MovementTypeID_CACHEITEM.CacheItemID) = False Or MovementTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Once the handle is cleared, the next call fails at the Nothing test before
                    ' the cache is consulted.
                    MovementTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ItemStockLocationTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If ItemStockLocationTypeID_CACHEITEM Is Nothing Then Return False
                If DataLayer.StockLocationType_SimpleList.CacheExists(ItemStockLocationTypeID_CACHEITEM.CacheItemID) = False Or ItemStockLocationTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ItemStockLocationTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.FromLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If FromLocationID_CACHEITEM Is Nothing Then Return False
                If DataLayer.Location.CacheExists(FromLocationID_CACHEITEM.CacheItemID) = False Or FromLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FromLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.FromStockLocationStockLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If FromStockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
                If DataLayer.StockLocation_StockLocationList.CacheExists(FromStockLocationStockLocationID_CACHEITEM.CacheItemID) = False Or FromStockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FromStockLocationStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ToLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If ToLocationID_CACHEITEM Is Nothing Then Return False
                If DataLayer.Location.CacheExists(ToLocationID_CACHEITEM.CacheItemID) = False Or ToLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ToLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ToStockLocationStockLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If ToStockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
                If DataLayer.StockLocation_StockLocationList.CacheExists(ToStockLocationStockLocationID_CACHEITEM.CacheItemID) = False Or ToStockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ToStockLocationStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                If DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.StockCageOwnerClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If StockCageOwnerClientID_CACHEITEM Is Nothing Then Return False
                If DataLayer.Client_OwnerList.CacheExists(StockCageOwnerClientID_CACHEITEM.CacheItemID) = False Or StockCageOwnerClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    StockCageOwnerClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.AddedByUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.CacheList Then
                If AddedByUID_CACHEITEM Is Nothing Then Return False
                If DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) = False Or AddedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AddedByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Also reached when no combo box is in CacheList mode, since nothing is checked then.
            Return True

        End Function

    End Module

End Namespace

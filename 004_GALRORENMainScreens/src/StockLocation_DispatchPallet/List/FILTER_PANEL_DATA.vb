' Holds one shared cache entry per filter combo box and checks whether those cached lookups can
' still be used. Because the properties live in a Module, every caller in the process shares them.
' IsValid reads each combo's permission from the Fields object passed in and checks only the
' combos with Select permission. It clears any entry it finds stale.
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers

Namespace StockLocation_DispatchPallet.List
Module FILTER_PANEL_DATA
#Region "LocationID_CACHEITEM"
    ''' <summary>
    ''' Each of the five properties is paired with one combo box in IsValid and with the data-layer
    ''' list whose CacheExists checks its CacheItemID. Nothing means no usable entry is held.
    ''' </summary>
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region
#Region "StockLocationStockLocationID_CACHEITEM"
    Public Property StockLocationStockLocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region
#Region "DispatchLoadID_CACHEITEM"
    Public Property DispatchLoadID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region
#Region "DispatchOrderID_CACHEITEM"
    Public Property DispatchOrderID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region
#Region "FilterStockLocationStatusID_CACHEITEM"
    Public Property FilterStockLocationStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region
    ''' <summary>
    ''' Returns True only when every combo with Select permission has an entry that the data layer
    ''' still holds and whose ExpiryDateTime is later than now. Combos with any other permission are
    ''' skipped, so if none has Select, the result is True.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean
		If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            ' A missing entry fails the check but clears nothing.
            If LocationID_CACHEITEM Is Nothing Then Return False
            ' An entry expiring exactly now already counts as stale. The first stale entry is
            ' cleared and the method returns at once, so later entries wait for a later call. For
            ' example, if the location and status entries have both expired, only the location
            ' entry is cleared this time.
            If APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If StockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) = False Or StockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                StockLocationStockLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.DispatchLoadIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If DispatchLoadID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.DispatchLoad_SimpleList.CacheExists(DispatchLoadID_CACHEITEM.CacheItemID) = False Or DispatchLoadID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                DispatchLoadID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.DispatchOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If DispatchOrderID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(DispatchOrderID_CACHEITEM.CacheItemID) = False Or DispatchOrderID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                DispatchOrderID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.FilterStockLocationStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If FilterStockLocationStatusID_CACHEITEM Is Nothing Then Return False
            If APSV.DataLayer.StockLocationStatus.CacheExists(FilterStockLocationStatusID_CACHEITEM.CacheItemID) = False Or FilterStockLocationStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                FilterStockLocationStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function
End Module
End Namespace

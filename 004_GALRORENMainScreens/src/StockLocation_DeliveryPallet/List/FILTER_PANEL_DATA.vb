' Holds the cache items behind the location, parent stock location and stock location status
' filters of the delivery pallet list, and decides whether those items can still be used. IsValid
' checks each item only when its filter combo box is read-only. It clears an item once its data
' layer cache entry is gone or expired, so callers must load it again.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Components.Base
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Forms
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace StockLocation_DeliveryPallet.List
Module FILTER_PANEL_DATA
  ''' <summary>
  ''' Module fields live for the whole process, so each of these cache entries is shared by every
  ''' use of the filter panel until it is replaced or cleared.
  ''' </summary>
  Private _LocationID_CACHEITEM As CacheItem
  Private _ParentStockLocationID_CACHEITEM As CacheItem
  Private _StockLocationStatusID_CACHEITEM As CacheItem

  Public Property LocationID_CACHEITEM As CacheItem
    Get
      Return _LocationID_CACHEITEM
    End Get
    Set(ByVal value As CacheItem)
      _LocationID_CACHEITEM = value
    End Set
  End Property

  Public Property ParentStockLocationID_CACHEITEM As CacheItem
    Get
      Return _ParentStockLocationID_CACHEITEM
    End Get
    Set(ByVal value As CacheItem)
      _ParentStockLocationID_CACHEITEM = value
    End Set
  End Property

  Public Property StockLocationStatusID_CACHEITEM As CacheItem
    Get
      Return _StockLocationStatusID_CACHEITEM
    End Get
    Set(ByVal value As CacheItem)
      _StockLocationStatusID_CACHEITEM = value
    End Set
  End Property

  Public Function IsValid(ByVal Fields As Screens.StockLocation_DeliveryPallet.List.Fields) As Boolean
    Dim _Pass As Boolean = True

    ' A filter is checked only when its combo box is read-only; an editable filter never makes the
    ' panel invalid, whatever its cache item holds.
    If Fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      ' Nothing is tested first because the ElseIf reads CacheItemID and ExpiryDateTime; Or does
      ' not short-circuit, so both cache tests run once the item exists.
      If LocationID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID)) Or _
         LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ' An item whose expiry equals the current time already counts as stale; it is cleared and
        ' the first failing filter ends the check, so later filters are not examined or cleared.
        LocationID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If Fields.ParentStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If ParentStockLocationID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(ParentStockLocationID_CACHEITEM.CacheItemID)) Or _
         ParentStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ParentStockLocationID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If Fields.StockLocationStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
      If StockLocationStatusID_CACHEITEM Is Nothing Then
        Return False
      ElseIf (Not APSV.DataLayer.StockLocationStatus.CacheExists(StockLocationStatusID_CACHEITEM.CacheItemID)) Or _
         StockLocationStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        StockLocationStatusID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return _Pass
  End Function

End Module
End Namespace

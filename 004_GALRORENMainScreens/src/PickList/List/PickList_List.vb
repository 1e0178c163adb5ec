' Decides whether the cached lookup data for the pick list screen can still be used. Each check
' takes a CacheItem held in module-level shared state. It returns False when the item is missing,
' when its data layer's CacheExists no longer reports it, or when it is at or past its
' ExpiryDateTime. A stale item is cleared to Nothing, so the caller has to supply a new one.
' Grid_DATA covers the grid's own cache, and FILTER_PANEL_DATA covers one cache per filter combo
' box, but only for boxes whose permission is ReadOnly or FullAccess.
Imports System.Net.Sockets
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Framework
Imports RalnoRo.Reporting.Framework

Namespace PickList.List
    ''' <summary>
    ''' Module members are shared, so the grid's cache item lives for the whole application run
    ''' rather than per form instance.
    ''' </summary>
    Friend Module Grid_DATA
#Region "Common"
        Public Property CacheItem As CacheItem
#End Region

        ''' <summary>
        ''' Returns True only when a cache item is set, still exists in the PickList_List cache and
        ''' has not expired. For example, an expiry of 10:00 checked at 10:00 gives Date.Compare 0,
        ''' so the item is dropped and False is returned.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or does not short-circuit, so CacheExists is queried even when the expiry test alone
            ' would already fail.
            If Not APSV.DataLayer.PickList_List.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module

    ''' <summary>
    ''' Holds one cache item per filter combo box; the From and To pairs are checked against the
    ''' same Location and StockLocation_StockLocationList caches.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

#Region "CacheItem"
        Public Property FilterPickListStatusID_CACHEITEM As CacheItem

        Public Property FromLocationID_CACHEITEM As CacheItem

        Public Property FromStockLocationID_CACHEITEM As CacheItem

        Public Property ToLocationID_CACHEITEM As CacheItem

        Public Property ToStockLocationID_CACHEITEM As CacheItem

#End Region


        ''' <summary>
        ''' Checks the filters in a fixed order and returns False at the first failure, so only that
        ''' item is cleared and later ones stay untouched until another call. A box with any other
        ''' permission type is skipped and needs no cache item.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
#Region "PickListStatusID"
            If fields.FilterPickListStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Or
               fields.FilterPickListStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                If FilterPickListStatusID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not APSV.DataLayer.PickListStatus.CacheExists(FilterPickListStatusID_CACHEITEM.CacheItemID) Or Date.Compare(FilterPickListStatusID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    FilterPickListStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

#Region "FromLocationID"
            If fields.FromLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Or
               fields.FromLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                If FromLocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not APSV.DataLayer.Location.CacheExists(FromLocationID_CACHEITEM.CacheItemID) Or Date.Compare(FromLocationID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    FromLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

#Region "FromStockLocationID"
            If fields.FromStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Or
               fields.FromStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                If FromStockLocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(FromStockLocationID_CACHEITEM.CacheItemID) Or Date.Compare(FromStockLocationID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    FromStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

#Region "ToLocationID"
            If fields.ToLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Or
               fields.ToLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                If ToLocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not APSV.DataLayer.Location.CacheExists(ToLocationID_CACHEITEM.CacheItemID) Or Date.Compare(ToLocationID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    ToLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

#Region "ToStockLocationID"
            If fields.ToStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Or
               fields.ToStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                If ToStockLocationID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(ToStockLocationID_CACHEITEM.CacheItemID) Or Date.Compare(ToStockLocationID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    ToStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If
#End Region

            ' Reached only when every filter with ReadOnly or FullAccess permission has a live
            ' cache item.
            Return True
        End Function
    End Module
End Namespace

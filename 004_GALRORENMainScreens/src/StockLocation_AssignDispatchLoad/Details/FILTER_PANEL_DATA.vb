' Holds the cached lookup lists behind the filter panel's three combo boxes and decides whether
' they can still be reused. Each cache item lives in a module-level field, so one copy is shared
' by every caller in the process. IsValid walks the three combos in a fixed order. For each combo
' whose permission is Show, it requires the cache item to be present, still registered in the
' matching data-layer cache and not expired. The first failure ends the check.
Imports GALROREN.Common
Imports GALROREN.Common.DataHelpers
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace StockLocation_AssignDispatchLoad.Details

    Module FILTER_PANEL_DATA

#Region "Cache Item properties Variables "
        Private _DispatchOrderID_CACHEITEM As Common.DAL.Framework.CacheItem

        Private _LocationID_CACHEITEM As Common.DAL.Framework.CacheItem

        Private _StockLocationStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem

#End Region

#Region "Cache Item properties "
        Public Property DispatchOrderID_CACHEITEM() As Common.DAL.Framework.CacheItem
            Get
                Return _DispatchOrderID_CACHEITEM
            End Get
            Set(ByVal Value As Common.DAL.Framework.CacheItem)
                _DispatchOrderID_CACHEITEM = Value
            End Set
        End Property

        Public Property LocationID_CACHEITEM() As Common.DAL.Framework.CacheItem
            Get
                Return _LocationID_CACHEITEM
            End Get
            Set(ByVal Value As Common.DAL.Framework.CacheItem)
                _LocationID_CACHEITEM = Value
            End Set
        End Property

        Public Property StockLocationStockLocationID_CACHEITEM() As Common.DAL.Framework.CacheItem
            Get
                Return _StockLocationStockLocationID_CACHEITEM
            End Get
            Set(ByVal Value As Common.DAL.Framework.CacheItem)
                _StockLocationStockLocationID_CACHEITEM = Value
            End Set
        End Property
#End Region


        ''' <summary>
        ''' Only combos shown to the current user are checked, and any other permission type skips
        ''' that block, so with all three hidden the result is True even when every cache item is
        ''' Nothing.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.DispatchOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If DispatchOrderID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' Or evaluates both sides, so ExpiryDateTime is read even when the cache entry
                    ' is missing; because of <=, an item whose expiry equals the current time
                    ' already counts as stale.
                    If Not APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(DispatchOrderID_CACHEITEM.CacheItemID) Or DispatchOrderID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        ' Clearing the stale item makes later calls fail at the Nothing test until
                        ' a new item is assigned.
                        DispatchOrderID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If LocationID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        LocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            ' If an earlier block returned, this item is neither checked nor cleared in that call.
            If fields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Show Then
                If StockLocationStockLocationID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) Or StockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        StockLocationStockLocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If

            ' Reached only when every shown combo has a live cache item.
            Return True
        End Function
    End Module
End Namespace

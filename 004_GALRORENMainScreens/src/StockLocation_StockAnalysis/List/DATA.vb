' Tracks whether cached data behind the stock analysis list and its filter combo boxes can still
' be reused, and carries the spawn flags for the screen. Each module keeps its cache items as
' shared module-level state, so every caller sees the same values. When IsValid finds an item
' stale, it clears that item, so later calls report False until a new item is stored.
' SpawnParameters starts with both flags off.
Imports GALROREN.Common.Helpers

Namespace StockLocation_StockAnalysis.List

    Module Grid_DATA

        ''' <summary>
        ''' Nothing means no grid cache is recorded. IsValid resets this to Nothing once the cache
        ''' no longer exists or has expired.
        ''' </summary>
        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' Or evaluates both sides, so the existence lookup still runs for an item that has
            ' already expired. An item whose expiry equals the current time counts as expired.
            If APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then

                ' Clearing the reference makes later calls fail at the Nothing check without
                ' querying the data layer.
                CacheItem = Nothing
                Return False

            End If

            Return True

        End Function

    End Module

    Module FILTER_PANEL_DATA

        Public Property AssetTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ParentStockLocationStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem
        Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only combo boxes whose current permission is Full are checked. A combo with any other
        ''' permission never makes the result False, even when its cache item is Nothing. The first
        ''' failing check returns at once, so stale items further down keep their reference until a
        ''' later call reaches them.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

                If AssetTypeID_CACHEITEM Is Nothing Then Return False

                If APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) = False Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    AssetTypeID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

                If LocationID_CACHEITEM Is Nothing Then Return False

                If APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    LocationID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            If fields.ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

                If ParentStockLocationStockLocationID_CACHEITEM Is Nothing Then Return False

                If APSV.DataLayer.StockLocation_StockLocationList.CacheExists(ParentStockLocationStockLocationID_CACHEITEM.CacheItemID) = False Or ParentStockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ParentStockLocationStockLocationID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then

                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False

                If APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            Return True

        End Function

    End Module

    ''' <summary>
    ''' Implements ISpawnParameters with plain backing fields, and the setters store values without
    ''' checks.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _HasSpawnCallValue As Boolean
        Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Private _HasVisibleFilterSpawnCallValue As Boolean
        Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(ByVal value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        ''' <summary>
        ''' Both flags start False until a caller sets them.
        ''' </summary>
        Public Sub New()

            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False

        End Sub

    End Class

End Namespace

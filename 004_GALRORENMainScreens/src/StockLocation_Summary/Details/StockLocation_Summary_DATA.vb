' Holds the launch parameters for the stock location summary details screen and the module-level
' cache holders its grids and filter combo boxes use. Setting a parameter to a true or non-null
' value raises HasSpawnCallValue, and most parameters also raise HasVisibleFilterSpawnCallValue.
' Each cache module keeps a shared CacheItem, and its IsValid checks that the item still exists in
' its data layer list and has not expired. On failure, IsValid clears the item so later calls fail
' fast. The filter modules skip the check for any combo box whose permission is Hidden.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region " Imports "

Imports RalnoRo
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common

#End Region

#Region " GALROREN.Main.Screens.StockLocation_Summary.Details "

Namespace StockLocation_Summary.Details

#Region " Spawning Parameters "

    ''' <summary>
    ''' Values set here are read back through ISpawnParameters. The two flags record whether any
    ''' parameter, or any parameter shown in the filter panel, was supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region " Methods "

#End Region

#Region " RegisterProperty Parameters "

#Region " Main Parameters "

        ''' <summary>
        ''' The setters below only ever set these flags to True, never back to False. Once raised, a
        ''' flag stays raised unless it is assigned directly.
        ''' </summary>
        Public Property HasSpawnCallValue() As Boolean Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Defaults to False rather than Nothing. HasAsset and HasNoAsset are independent, so both
        ''' can be True at once.
        ''' </summary>
        Private _HasAsset As Boolean? = False
        Public Property HasAsset As Boolean?
            Get
                Return _HasAsset
            End Get
            Set(value As Boolean?)
                _HasAsset = value
                ' Comparing a Boolean? to True gives Nothing when the value is Nothing, and If
                ' treats that as false. So assigning Nothing or False leaves both flags untouched.
                If value = True Then
                    Me.HasSpawnCallValue = True
                End If
                If value = True Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _HasNoAsset As Boolean? = False
        Public Property HasNoAsset As Boolean?
            Get
                Return _HasNoAsset
            End Get
            Set(value As Boolean?)
                _HasNoAsset = value
                If value = True Then
                    Me.HasSpawnCallValue = True
                End If
                If value = True Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _IsStockLocation_ItemTab As Boolean? = False
        ''' <summary>
        ''' Unlike the asset parameters, this one raises only HasSpawnCallValue and not the
        ''' visible-filter flag.
        ''' </summary>
        Public Property IsStockLocation_ItemTab As Boolean?
            Get
                Return _IsStockLocation_ItemTab
            End Get
            Set(value As Boolean?)
                _IsStockLocation_ItemTab = value
                If value = True Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _LocationID As Integer? = Nothing
        Public Property LocationID As Integer?
            Get
                Return _LocationID
            End Get
            Set(value As Integer?)
                _LocationID = value
                ' Any non-null value counts, including 0 or a negative ID, so LocationID = 0 still
                ' raises both flags.
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
                If value IsNot Nothing Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StockLocation_Item_LocationID As Integer? = Nothing
        ''' <summary>
        ''' Like IsStockLocation_ItemTab, this raises only HasSpawnCallValue.
        ''' </summary>
        Public Property StockLocation_Item_LocationID As Integer?
            Get
                Return _StockLocation_Item_LocationID
            End Get
            Set(value As Integer?)
                _StockLocation_Item_LocationID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StockLocation_Item_StockLocationStockLocationID As Integer? = Nothing
        Public Property StockLocation_Item_StockLocationStockLocationID As Integer?
            Get
                Return _StockLocation_Item_StockLocationStockLocationID
            End Get
            Set(value As Integer?)
                _StockLocation_Item_StockLocationStockLocationID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
                If value IsNot Nothing Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

        Private _StockLocation_Item_StockLocationTypeID As Integer? = Nothing
        Public Property StockLocation_Item_StockLocationTypeID As Integer?
            Get
                Return _StockLocation_Item_StockLocationTypeID
            End Get
            Set(value As Integer?)
                _StockLocation_Item_StockLocationTypeID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
                If value IsNot Nothing Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

#End Region

#End Region

    End Class

#End Region

#Region " Cache Items "

    ''' <summary>
    ''' A Module is shared for the whole application, so this single CacheItem is seen by every
    ''' caller.
    ''' </summary>
    Module StockLocation_SummaryGrid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            ' With no item cached, the result is False without querying the data layer.
            If CacheItem Is Nothing Then Return False

            ' OrElse short-circuits, so expiry is only checked when the cache still exists. An
            ' ExpiryDateTime equal to DateTime.Now already counts as expired: with expiry 10:00:00
            ' and now 10:00:00, <= is true and the item is discarded.
            If (Helpers.APSV.DataLayer.StockLocation_Summary.CacheExists(CacheItem.CacheItemID) = False) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                ' Clearing the item makes the next IsValid call return False at the Nothing check,
                ' so callers must reload and reassign CacheItem.
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

    ''' <summary>
    ''' Follows the same validity rules as the summary grid module, but is checked against the item
    ''' list cache.
    ''' </summary>
    Module StockLocation_ItemGrid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If (Helpers.APSV.DataLayer.StockLocation_ItemList.CacheExists(CacheItem.CacheItemID) = False) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

    ''' <summary>
    ''' Follows the same rules again, checked against the item report list cache.
    ''' </summary>
    Module StockLocation_ItemReportGrid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If (Helpers.APSV.DataLayer.StockLocation_ItemReportList.CacheExists(CacheItem.CacheItemID) = False) OrElse (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

#End Region

#Region " Filter Panel Cache Items "

    Module FILTER_PANEL_DATA

        Public Property LocationID_CACHEITEM As DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' A hidden combo box needs no cached list. When the control is Hidden, this returns
            ' True even if LocationID_CACHEITEM is Nothing.
            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Hidden Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If (Helpers.APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) = False) OrElse (LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

    Module TAB_STOCKLOCATION_ITEM_FILTER_DATA

        Public Property StockLocationStockLocationID_CACHEITEM As DAL.Framework.CacheItem
        Public Property StockLocationTypeID_CACHEITEM As DAL.Framework.CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' The two checks run in order, and the first failure returns False at once. So when
            ' the first item is stale, the second is not examined or cleared in that call.
            If fields.StockLocation_Item_StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Hidden Then
                If StockLocationStockLocationID_CACHEITEM Is Nothing Then Return False
                If (Helpers.APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) = False) OrElse (StockLocationStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    StockLocationStockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Like the first check, this one is skipped entirely when the type combo box is
            ' Hidden.
            If fields.StockLocation_Item_StockLocationTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.Hidden Then
                If StockLocationTypeID_CACHEITEM Is Nothing Then Return False
                If (Helpers.APSV.DataLayer.StockLocationType_SimpleList.CacheExists(StockLocationTypeID_CACHEITEM.CacheItemID) = False) OrElse (StockLocationTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                    StockLocationTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every visible combo box has a cached item that exists and has not
            ' expired.
            Return True
        End Function

    End Module

#End Region

End Namespace

#End Region

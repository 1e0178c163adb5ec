' Keeps cache handles for the stocktake item details screen and holds the parameters used to open
' it. Each module stores one CacheItem and offers an IsValid check that callers run before reusing
' cached data. A handle counts as valid only while the data layer still reports its cache and its
' expiry time is in the future; a stale handle is cleared. SpawnParameters stores incoming values
' and raises its two flags as they arrive, so callers can tell whether anything was passed and
' whether a filter should be shown.
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace StocktakeItem.Details

    Friend Module SCREENDATA
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' With no handle this returns False. Otherwise it always runs both the cache lookup and
        ''' the expiry check, because Or does not short-circuit. If either fails, CacheItem is
        ''' cleared, so the next call returns False at the first test.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now() Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Friend Module StocktakeItemGrid_DATA
        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Follows the same rule as SCREENDATA.IsValid, but checks the full stocktake item list
        ''' cache instead of the stocktake cache.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If Not DataLayer.StocktakeItem_FullList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now() Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Friend Module FILTER_PANEL_DATA

        Public Property StocktakeStockLocationID_CACHEITEM As CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' If the location combo box has any permission other than Read, the panel counts as
            ' valid with no cache at all. Only Read permission needs a live location list cache.
            If Not DirectCast(fields.StocktakeStockLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then Return True
            If StocktakeStockLocationID_CACHEITEM Is Nothing Then Return False

            If Not DataLayer.StocktakeStockLocation_SimpleList.CacheExists(StocktakeStockLocationID_CACHEITEM.CacheItemID) Or StocktakeStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now() Then
                StocktakeStockLocationID_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False, and the setters below only ever set them to True. Assigning
        ''' Nothing or False later never clears them.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        ''' <summary>
        ''' These default to False rather than Nothing, so an unset IsCurrentUser or IsRecent reads
        ''' as an explicit False.
        ''' </summary>
        Private _IsCurrentUser As Boolean? = False
        Private _IsRecent As Boolean? = False
        Private _StocktakeID As Integer? = Nothing
        Private _StocktakeStockLocationID As Integer? = Nothing


        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property
        ''' <summary>
        ''' How far a spawn with a visible filter goes: FilterAndContent counts the filter as applied, so
        ''' the content is loaded at once (read by Configuration.Initialise).
        ''' </summary>
        Public Property FilterLevel As FilterType = FilterType.FilterAndContent
        Public Property IsCurrentUser As Boolean?
            Get
                Return _IsCurrentUser
            End Get
            Set(ByVal value As Boolean?)
                _IsCurrentUser = value
                ' Only a True value raises the flags. False or Nothing leave them as they were.
                If value.HasValue AndAlso value Then HasSpawnCallValue = True
                If value.HasValue AndAlso value Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property IsRecent As Boolean?
            Get
                Return _IsRecent
            End Get
            Set(ByVal value As Boolean?)
                _IsRecent = value
                If value.HasValue AndAlso value Then HasSpawnCallValue = True
                If value.HasValue AndAlso value Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
        Public Property StocktakeID As Integer?
            Get
                Return _StocktakeID
            End Get
            Set(ByVal value As Integer?)
                _StocktakeID = value
                ' Any ID, zero included, marks a spawn value. Unlike the location ID, it does not
                ' ask for a visible filter.
                If value.HasValue Then Me.HasSpawnCallValue = True
            End Set
        End Property
        Public Property StocktakeStockLocationID As Integer?
            Get
                Return _StocktakeStockLocationID
            End Get
            Set(ByVal value As Integer?)
                _StocktakeStockLocationID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

    End Class

    ''' <summary>
    ''' FilterAndContent is the only member and the default for FilterLevel.
    ''' </summary>
    Public Enum FilterType
        FilterAndContent
    End Enum

End Namespace

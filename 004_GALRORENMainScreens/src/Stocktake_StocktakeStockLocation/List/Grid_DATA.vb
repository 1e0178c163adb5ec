Imports GALROREN.Common.Helpers

Namespace Stocktake_StocktakeStockLocation.List

#Region " Grid_DATA "
''' <summary>
'''     The data container for the <see cref="Grid"/> control.
''' </summary>
Friend Module Grid_DATA

#Region " Properties "

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList">Stock Cage Mixed Asset List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the Stock Cage Mixed Asset List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.Grid_DATA.IsValid()">Grid_DATA.IsValid()</see></para>
    ''' </remarks>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

#Region " Methods "

    ''' <summary>
    '''     Determines whether the cached data is still present and has not expired.
    ''' </summary>
    ''' <returns>True or False.</returns>
    Public Function IsValid() As Boolean
        ' A Nothing item means no data has been cached yet, or a stale item was cleared by an
        ' earlier call. The caller must load the data and assign a new item before this returns
        ' True.
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            ' The stale item is dropped, so later calls take the Nothing branch without querying
            ' the cache store again. The check above uses Or, which does not short-circuit, so
            ' CacheExists runs even when the item has already expired. An expiry equal to the
            ' current time counts as expired: an item expiring at 10:00:00 fails a check made at
            ' 10:00:00.
            CacheItem = Nothing
            Return False
        End If

        ' Reached only when the item is set, its cache entry still exists, and its expiry is
        ' strictly later than Date.Now.
        Return True
    End Function

#End Region

End Module
#End Region

#Region " FILTER_PANEL_DATA "
''' <summary>
'''     The data container for the filter panel.
''' </summary>
Friend Module FILTER_PANEL_DATA

#Region " Properties "

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.Location">Location</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the Location cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property LocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList">StockLocation List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the StockLocation List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property StockLocationStockLocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList">Stocktake Simple List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the Stocktake Simple List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property StocktakeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList">Client Simple List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the Client Simple List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property FilterConsignmentClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_SimpleList">DispatchOrder Simple List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the DispatchOrder Simple List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property FilterDispatchOrderID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    '''     The <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the <see cref="GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList">ServiceContract Simple List</see> cache.
    ''' </summary>
    ''' <returns>A <see cref="GALROREN.Common.DAL.Framework.CacheItem">cache item</see> for the ServiceContract Simple List cache.</returns>
    ''' <remarks>
    '''     This property is used in the following instances:
    '''     <para><see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List.FILTER_PANEL_DATA.IsValid(Fields)">FILTER_PANEL_DATA.IsValid(Fields)</see></para>
    ''' </remarks>
    Public Property FilterServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The filter values cleared with their cache items when the screen is shown (Configuration.ShowScreen).
    ''' </summary>
    Public Property LocationID As Integer?
    Public Property StockLocationStockLocationID As Integer?
    Public Property StocktakeID As Integer?
    Public Property StocktakeState As Integer?
    Public Property FilterConsignmentClientID As Integer?
    Public Property FilterDispatchOrderID As Integer?
    Public Property FilterServiceContractID As Integer?

#End Region

#Region " Methods "

    ''' <summary>
    '''     Determines whether the cached data of every allowed filter is still present and has not expired.
    ''' </summary>
    ''' <param name="fields">The filter panel fields whose permissions are checked.</param>
    ''' <returns>True or False.</returns>
    Public Function IsValid(fields As Fields) As Boolean
        ' Fields is read without a Nothing check, so a Nothing argument raises
        ' NullReferenceException here. Each filter is checked only when its combo box is Allowed.
        ' For any other permission type, its cache item may be Nothing or stale and still not fail
        ' validation, and a stale item is not cleared.
        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If LocationID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the item makes the next call fail on the Nothing branch until a fresh
                ' item is assigned.
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Checks run in a fixed order and stop at the first allowed filter that fails. Any later
        ' filters are not examined in that call, so their stale items stay set until a later call
        ' reaches them.
        If fields.StockLocationStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If StockLocationStockLocationID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationStockLocationID_CACHEITEM.CacheItemID) Or Date.Compare(StockLocationStockLocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                StockLocationStockLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.StocktakeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If StocktakeID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.Stocktake_SimpleList.CacheExists(StocktakeID_CACHEITEM.CacheItemID) Or Date.Compare(StocktakeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                StocktakeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If FilterConsignmentClientID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.Client_SimpleList.CacheExists(FilterConsignmentClientID_CACHEITEM.CacheItemID) Or Date.Compare(FilterConsignmentClientID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                FilterConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterDispatchOrderIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If FilterDispatchOrderID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.DispatchOrder_SimpleList.CacheExists(FilterDispatchOrderID_CACHEITEM.CacheItemID) Or Date.Compare(FilterDispatchOrderID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                FilterDispatchOrderID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterServiceContractIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
            If FilterServiceContractID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.ServiceContract_SimpleList.CacheExists(FilterServiceContractID_CACHEITEM.CacheItemID) Or Date.Compare(FilterServiceContractID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                FilterServiceContractID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Also returned when no filter is Allowed, because every block is then skipped.
        Return True
    End Function

#End Region

End Module
#End Region

#Region " SpawnParameters "
''' <summary>
'''     The spawn parameter object for the <see cref="GALROREN.Main.Screens.Stocktake_StocktakeStockLocation.List">Screen</see>.
''' </summary>
Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Constructors "

    ''' <summary>
    '''     Creates a new SpawnParameters instance.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Fields "

    ''' <summary>
    ''' The integer values start as Nothing, meaning unset. The two Boolean values start as False
    ''' rather than Nothing, so their getters return False even when never assigned.
    ''' </summary>
    Private _FilterConsignmentClientID As Integer? = Nothing
    Private _HasMixedAsset As Boolean? = False
    Private _IsNotInternal As Boolean? = False
    Private _LocationID As Integer? = Nothing
    Private _StocktakeID As Integer? = Nothing

#End Region

#Region " Properties "

    ''' <summary>
    '''     Gets or sets whether any spawn parameters are set.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    '''     Gets or sets whether any visible filter spawn parameters are set.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    '''     Gets or sets the spawn value for the Filter Consignment Client ID field.
    ''' </summary>
    ''' <returns>A Integer? value.</returns>
    Public Property FilterConsignmentClientID As Integer?
        Get
            Return _FilterConsignmentClientID
        End Get
        Set(value As Integer?)
            _FilterConsignmentClientID = value

            ' Any non-Nothing value sets the flags, including 0. The setters only ever raise the
            ' flags. Assigning Nothing later keeps the earlier value and leaves both flags True.
            If value IsNot Nothing Then HasSpawnCallValue = True
            ' In every setter both flags are raised together, so HasVisibleFilterSpawnCallValue
            ' never becomes True without HasSpawnCallValue.
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets the spawn value for the Has Mixed Asset field.
    ''' </summary>
    ''' <returns>A Boolean? value.</returns>
    Public Property HasMixedAsset As Boolean?
        Get
            Return _HasMixedAsset
        End Get
        Set(value As Boolean?)
            _HasMixedAsset = value

            ' Only True marks a spawn value. False and Nothing leave both flags as they were,
            ' matching the default of False, which also counts as no value. The IsNot Nothing test
            ' comes first, so the inner If only sees a Boolean that has a value.
            If value IsNot Nothing Then If value Then HasSpawnCallValue = True
            If value IsNot Nothing Then If value Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets the spawn value for the Is Not Internal field.
    ''' </summary>
    ''' <returns>A Boolean? value.</returns>
    Public Property IsNotInternal As Boolean?
        Get
            Return _IsNotInternal
        End Get
        Set(value As Boolean?)
            _IsNotInternal = value

            ' Same rule as HasMixedAsset: only True raises the flags. Setting False after True
            ' does not lower them.
            If value IsNot Nothing Then If value Then HasSpawnCallValue = True
            If value IsNot Nothing Then If value Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets the spawn value for the Location field.
    ''' </summary>
    ''' <returns>A Integer? value.</returns>
    Public Property LocationID As Integer?
        Get
            Return _LocationID
        End Get
        Set(value As Integer?)
            _LocationID = value

            ' A non-Nothing location raises both flags. Clearing it to Nothing does not lower
            ' them.
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    '''     Gets or sets the spawn value for the Stocktake field.
    ''' </summary>
    ''' <returns>A Integer? value.</returns>
    Public Property StocktakeID As Integer?
        Get
            Return _StocktakeID
        End Get
        Set(value As Integer?)
            _StocktakeID = value

            ' A non-Nothing stocktake raises both flags. Clearing it to Nothing does not lower
            ' them.
            If value IsNot Nothing Then HasSpawnCallValue = True
            If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
#End Region

End Namespace

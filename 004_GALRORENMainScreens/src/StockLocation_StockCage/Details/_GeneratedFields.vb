' Holds shared state for a stock-location details screen built on the partial Fields class.
' Structures nested in Fields expose grid columns as Shared properties, one structure per grid.
' Modules each keep one cached data item and an IsValid check that asks the matching data-layer
' list whether that cache still exists and whether the item has expired, clearing the item when
' either fails. The combo-box cache module does that check only while its combo box needs
' authorisation. SpawnParameters carries values supplied when the screen is opened, and its
' setters raise flags recording that such a value arrived.
Imports GALROREN.Common
Imports RalnoRo.WinForms

Namespace StockLocation_StockCage.Details

    Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region " CONTROL DEFINITIONS "

#Region "Contained Object LISTBOX DEFINITIONS"

#End Region

#Region " LOOKUP LISTBOX DEFINITIONS "

#End Region

#Region "Contained Object DROPDOWN DEFINITIONS"

#End Region

#Region " LOOKUP DROPDOWN DEFINITIONS "

#End Region

#Region "Contained Object GRID DEFINITIONS"

    Partial Friend Structure Movement_StockCageAssetGrid_Columns

#Region "LEFT Columns"
        ''' <summary>
        ''' Columns are Shared, so every Fields instance and every open copy of the screen reads the
        ''' same GridColumn objects; each stays Nothing until some code assigns it.
        ''' </summary>
        Public Shared Property AssetSerialNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MovementTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToStockLocationFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AssetModelName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ManufacturerName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CompositeOwnerClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ConsignmentClientName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesOrderNo As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ServiceContractName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator121764 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StocktakeRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PreSeparator121758 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditStocktakeButton As RalnoRo.WinForms.Controls.Grids.GridColumn
#End Region

    End Structure

    ''' <summary>
    ''' Unlike the asset grid structure above, this one is not declared Partial, so all of its
    ''' columns must be declared here.
    ''' </summary>
    Friend Structure StockLocationMovementGrid_Columns

        'Grid Column Definitions
#Region "LEFT Columns"
        ''' <summary>
        ''' The COLUMN_ prefixed entries come first in the left group, ahead of the ID and data
        ''' columns declared below.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property HasPickListID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasStocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property ItemStockLocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MovementID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PickListID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StocktakeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property MovementTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn

        Public Shared Property FromLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromStockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property FromHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToStockLocationStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ToHandlingUnitStockLocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PreSeparator129363 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PickListRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property StocktakeRef As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator129371 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property AddedText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn


#End Region

    End Structure

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Module members are shared, so one cache item serves the whole process rather than each
    ''' screen instance.
    ''' </summary>
    Friend Module SCREENDATA

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        ''' <summary>
        ''' Returns True only when an item is held, the StockLocation_StockCage data layer still
        ''' reports its CacheItemID, and its expiry is later than now. Because Or does not
        ''' short-circuit, CacheExists runs and ExpiryDateTime is read even when one of them has
        ''' already failed. Example: with ExpiryDateTime one minute in the past, the item is cleared
        ''' and False is returned; the next call then returns False at the Nothing check.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                ' Clearing the stale item means later calls fail fast at the Nothing check without
                ' calling the data layer again, until a fresh item is assigned.
                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

    End Module

#Region " LOOKUP LISTBOX DATA "


#End Region

#Region " LOOKUP DROPDOWN DATA "


#End Region

#Region "Contained Object LISTBOX DATA"


#End Region

#Region " CONTAINED GRID CACHE ITEMS "

    ''' <summary>
    ''' Same cache pattern as SCREENDATA, but validity is checked against the
    ''' StockLocation_StockLayerList data-layer cache.
    ''' </summary>
    Friend Module StockLocation_StockLayerGrid_DATA

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        ''' <summary>
        ''' An expiry exactly equal to DateTime.Now counts as expired, because the test uses &lt;=.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

    End Module

    ''' <summary>
    ''' Same pattern, checked against the Asset_StockCageList data-layer cache.
    ''' </summary>
    Friend Module Asset_StockCageGrid_DATA

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.Asset_StockCageList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

    End Module

    ''' <summary>
    ''' Same pattern, checked against the Movement_StockCageAssetList data-layer cache.
    ''' </summary>
    Friend Module Movement_StockCageAssetGrid_DATA

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.Movement_StockCageAssetList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

    End Module

    ''' <summary>
    ''' Same pattern, checked against the StockLocationMovement_ItemStockLocationList cache, not a
    ''' list named after the grid.
    ''' </summary>
    Friend Module StockLocationMovementGrid_DATA

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False

            Else

                Return True

            End If

        End Function

    End Module

#End Region

#Region " CONTROL COMBOBOX SERVER CACHE ITEMS "

    ''' <summary>
    ''' Caches the item used by the asset tab's StockLayerStockLocationID filter combo box,
    ''' validated against the StockLocation_StockLayerSimpleList cache.
    ''' </summary>
    Friend Module TAB_ASSET_FILTER_DATA

        Private _StockLayerStockLocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Property StockLayerStockLocationID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _StockLayerStockLocationID_CACHEITEM
            End Get
            Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
                _StockLayerStockLocationID_CACHEITEM = value
            End Set
        End Property


        ''' <summary>
        ''' fields must not be Nothing, because its combo box permissions are read first. The cache
        ''' is examined only when that permission is AuthorisationRequired. Under any other
        ''' permission type, True is returned even if no item is held. Example: the permission is
        ''' AuthorisationRequired and the item's expiry has passed, so the item is cleared and False
        ''' is returned.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.Asset_StockLayerStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AuthorisationRequired Then

                If StockLayerStockLocationID_CACHEITEM Is Nothing Then

                    Return False

                ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheExists(StockLayerStockLocationID_CACHEITEM.CacheItemID) Or StockLayerStockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                    StockLayerStockLocationID_CACHEITEM = Nothing
                    Return False

                End If

            End If

            ' Reached either when no authorisation is required or when the held item exists in the
            ' data layer and has not expired.
            Return True

        End Function

    End Module

#End Region

    ''' <summary>
    ''' Each value setter raises HasSpawnCallValue (and in one case HasVisibleFilterSpawnCallValue)
    ''' but never lowers it. Setting a value and then setting it back to Nothing therefore leaves
    ''' the flag True.
    ''' </summary>
    Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False

        Private _Asset_StockLayerStockLocationID As Integer? = Nothing
        ''' <summary>
        ''' Starts as False rather than Nothing, and that initial value does not raise any flag
        ''' because the field is assigned directly, bypassing the setter.
        ''' </summary>
        Private _IsAssetTab As Boolean? = False
        Private _StockLocationID As Integer? = Nothing


        ''' <summary>
        ''' Callers can also set these flags directly through the interface, independent of whether
        ''' any value property was assigned.
        ''' </summary>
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

        Public Property Asset_StockLayerStockLocationID As Integer?
            Get
                Return _Asset_StockLayerStockLocationID
            End Get
            Set(value As Integer?)
                _Asset_StockLayerStockLocationID = value
                ' Any non-null ID, including 0, raises both flags. This is the only setter that
                ' raises HasVisibleFilterSpawnCallValue.
                If Not value Is Nothing Then _HasSpawnCallValue = True
                If Not value Is Nothing Then _HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Public Property IsAssetTab As Boolean?
            Get
                Return _IsAssetTab
            End Get
            Set(value As Boolean?)
                _IsAssetTab = value
                ' With a nullable Boolean, Nothing = True evaluates to Nothing, which If treats as
                ' false. So only an explicit True raises the flag; False and Nothing leave it
                ' unchanged.
                If value = True Then _HasSpawnCallValue = True
            End Set
        End Property

        Public Property StockLocationID As Integer?
            Get
                Return _StockLocationID
            End Get
            Set(value As Integer?)
                _StockLocationID = value
                ' A non-null location ID raises only HasSpawnCallValue, not the visible-filter
                ' flag.
                If Not value Is Nothing Then _HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace

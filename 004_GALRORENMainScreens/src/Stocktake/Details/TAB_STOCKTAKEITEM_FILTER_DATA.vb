' Keeps the cache entries behind the stocktake stock location and stocktake item status filter
' combo boxes on the stocktake item tab. IsValid takes the screen's fields to read each combo
' box's current permission type, and checks an entry only when that type is View. Such an entry
' must be set, its ID must still exist in its data layer list, and its expiry must be later than
' now. The first failing entry is set to Nothing and the call returns False.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace Stocktake.Details

  Module TAB_STOCKTAKEITEM_FILTER_DATA

#Region "Declarations"

    ' ======================================================================================= '
    ' START ::Table References ::Declarations																								'
    ' ======================================================================================= '

    Public Property StocktakeStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    Public Property StocktakeItemStatusID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ' ======================================================================================= '
    ' END ::Table References ::Declarations																									'
    ' ======================================================================================= '

#End Region 'Declarations

#Region "Functions"

    Public Function IsValid(fields As Fields) As Boolean

      ' ======================================================================================= '
      ' START ::Table References ::Code																												'
      ' ======================================================================================= '

      If (fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View) Then
        ' If neither combo box has View permission, the function returns True without touching
        ' either entry or the data layer.
        If (StocktakeStockLocationID_CACHEITEM Is Nothing) Then
          Return False
        Else
          If (
          DataLayer.StocktakeStockLocation_SimpleList.CacheExists(StocktakeStockLocationID_CACHEITEM.CacheItemID) = False _
          Or StocktakeStockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now
          ) Then
            StocktakeStockLocationID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If

      If (fields.StocktakeItem_StocktakeItemStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View) Then
        If (StocktakeItemStatusID_CACHEITEM Is Nothing) Then
          Return False
        Else
          ' The status entry is validated against the data layer's stocktake item status list
          ' rather than the simple stocktake stock location list used above; an expiry equal to
          ' now also fails here.
          If (DataLayer.StocktakeItemStatus.CacheExists(StocktakeItemStatusID_CACHEITEM.CacheItemID) = False Or StocktakeItemStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            StocktakeItemStatusID_CACHEITEM = Nothing
            Return False
          End If
        End If
      End If

      ' ======================================================================================= '
      ' END ::Table References ::Code																													'
      ' ======================================================================================= '

      Return True
    End Function

#End Region 'Functions

  End Module

End Namespace

' Keeps the cache entry behind the stocktake stock location filter combo box on the movement tab,
' and IsValid decides whether it can still be used. The entry matters only when the combo box's
' current permission type is View. Then it must be present, its ID must still exist in the data
' layer's simple stocktake stock location list, and its expiry must lie after now; otherwise it is
' dropped and the call returns False.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace Stocktake.Details

  Module TAB_MOVEMENT_FILTER_DATA

#Region "Declarations"

    ' ======================================================================================= '
    ' START ::Table References ::Declarations																								'
    ' ======================================================================================= '

    Public Property StocktakeStockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ' ======================================================================================= '
    ' END ::Table References ::Declarations																									'
    ' ======================================================================================= '

#End Region 'Declarations

#Region "Functions"

    Public Function IsValid(fields As Fields) As Boolean

      ' ======================================================================================= '
      ' START ::Table References ::Code																												'
      ' ======================================================================================= '

      If (fields.Movement_StocktakeStockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.View) Then
        ' Under View permission a missing entry fails. With any other permission type the whole
        ' check is skipped, and the function returns True even with no entry.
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

      ' ======================================================================================= '
      ' END ::Table References ::Code																													'
      ' ======================================================================================= '

      Return True
    End Function

#End Region 'Functions

  End Module

End Namespace

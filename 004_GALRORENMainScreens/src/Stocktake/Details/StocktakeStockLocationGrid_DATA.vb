' Keeps the cache entries for the stocktake stock location grid: one for the grid rows and one for
' the stock location lookup. IsValid requires the grid entry and checks the lookup entry only when
' it is set. It treats either entry as unusable when its data layer list no longer holds its ID or
' its expiry is at or before now, setting that entry to Nothing and returning False.
Option Strict On
Option Explicit On
Option Infer On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace Stocktake.Details

  Module StocktakeStockLocationGrid_DATA

#Region "Declarations"

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

    ' ======================================================================================= '
    ' START ::Table References ::Declarations																								'
    ' ======================================================================================= '

    Public Property StockLocationID_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

    ' ======================================================================================= '
    ' END ::Table References ::Declarations																									'
    ' ======================================================================================= '

#End Region 'Declarations

#Region "Functions"

    Public Function IsValid() As Boolean

      If (CacheItem Is Nothing) Then
        Return False
      Else
        ' The grid entry is checked first; if it fails, the lookup entry is left as it is for this
        ' call.
        If (DataLayer.StocktakeStockLocation_StockLocationList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
          CacheItem = Nothing
          Return False
        End If
      End If

      ' ======================================================================================= '
      ' START ::Table References ::Code																												'
      ' ======================================================================================= '

      If Not StockLocationID_CACHEITEM Is Nothing Then
        ' A lookup entry left at Nothing passes here, unlike the grid entry, which must exist.
        If (DataLayer.StockLocation_StockLocationList.CacheExists(StockLocationID_CACHEITEM.CacheItemID) = False Or StockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
          StockLocationID_CACHEITEM = Nothing
          Return False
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

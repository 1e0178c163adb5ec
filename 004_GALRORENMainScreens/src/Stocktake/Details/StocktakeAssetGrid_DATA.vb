' Tracks one cache entry for the stocktake asset grid: IsValid accepts it only while the data
' layer's full stocktake asset list still holds its ID and its expiry lies after now, dropping it
' otherwise, and ClearAllCacheItems drops it directly.
Option Strict On
Option Explicit On
Option Infer On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace Stocktake.Details

  Module StocktakeAssetGrid_DATA

#Region "Declarations"

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

    ' ======================================================================================= '
    ' START ::Table References ::Declarations																								'
    ' ======================================================================================= '

    ' ======================================================================================= '
    ' END ::Table References ::Declarations																									'
    ' ======================================================================================= '

#End Region 'Declarations

#Region "Functions"

    Public Function IsValid() As Boolean

      If (CacheItem Is Nothing) Then
        Return False
      Else
        ' For example, with an expiry of 10:00 the check passes at 09:59 and fails from 10:00 on,
        ' even if the data layer still holds the ID.
        If (DataLayer.StocktakeAsset_FullList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
          CacheItem = Nothing
          Return False
        End If
      End If

      Return True
    End Function

    ''' <summary>
    ''' Drops the cached grid data, so the next refresh reloads it from the database.
    ''' </summary>
    Public Sub ClearAllCacheItems()
      CacheItem = Nothing
    End Sub

#End Region 'Functions

  End Module

End Namespace

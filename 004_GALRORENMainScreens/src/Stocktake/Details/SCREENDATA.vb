' Keeps the cache entries behind the stocktake detail screen: one for the screen data and one per
' lookup combo box. IsValid reports whether all of them can still be used. The screen entry must
' be present, while each combo box entry is checked only when it is set. Any entry whose ID the
' matching data layer list no longer holds, or whose expiry is at or before now, is set to Nothing
' and makes the call return False.
Option Strict On
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV

Namespace Stocktake.Details

    Module SCREENDATA

#Region "Declarations"

      Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

      ' ======================================================================================= '
      ' START ::Table References ::Declarations																								'
      ' ======================================================================================= '

      Public Property ConsignmentClientIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

      Public Property LocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

      Public Property StockTakeTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem = Nothing

      ' ======================================================================================= '
      ' END ::Table References ::Declarations																									'
      ' ======================================================================================= '

#End Region 'Declarations

#Region "Functions"

      Public Function IsValid() As Boolean

        ' A missing screen entry fails at once, so the combo box entries are not examined on that
        ' call.
        If (CacheItem Is Nothing) Then
          Return False
        Else
          If (DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
          End If
        End If

        ' ======================================================================================= '
        ' START ::Table References ::Code																												'
        ' ======================================================================================= '

        If Not ConsignmentClientIDComboBox_CACHEITEM Is Nothing Then
          ' Unlike the screen entry, a combo box entry left at Nothing passes. Checks stop at the
          ' first failure: if both the location and stocktake type entries are stale, the first
          ' call clears only the location one, and a later call clears the other.
          If (DataLayer.Client_SimpleList.CacheExists(ConsignmentClientIDComboBox_CACHEITEM.CacheItemID) = False Or ConsignmentClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            ConsignmentClientIDComboBox_CACHEITEM = Nothing
            Return False
          End If
        End If

        If Not LocationIDComboBox_CACHEITEM Is Nothing Then
          If (DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) = False Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            LocationIDComboBox_CACHEITEM = Nothing
            Return False
          End If
        End If

        If Not StockTakeTypeIDComboBox_CACHEITEM Is Nothing Then
          If (DataLayer.StocktakeType.CacheExists(StockTakeTypeIDComboBox_CACHEITEM.CacheItemID) = False Or StockTakeTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            StockTakeTypeIDComboBox_CACHEITEM = Nothing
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

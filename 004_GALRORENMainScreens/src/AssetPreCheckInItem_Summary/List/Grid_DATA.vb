Imports GALROREN.Common
Imports GALROREN.Common.DTO

Namespace AssetPreCheckInItem_Summary.List
''' <summary>
''' Shared list-grid cache entry; IsValid reports whether it can still be used. Written after
''' AssetPreCheckInItem_Full.List's Grid_DATA.
''' </summary>
Module Grid_DATA

#Region "Properties"

  Public Property CacheItem As DAL.Framework.CacheItem

#End Region

#Region "Functions"

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    ' Stale if the data layer dropped the entry or its expiry time is now or past.
    If Helpers.APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True
  End Function

#End Region

End Module
End Namespace

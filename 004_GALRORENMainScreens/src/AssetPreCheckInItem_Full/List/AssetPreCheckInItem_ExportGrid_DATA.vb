' Keeps one shared cache entry for the export list and reports whether it is still usable,
' discarding it when the data layer lacks it or it has expired.
Imports GALROREN.Common
Imports GALROREN.Common.DTO

Namespace AssetPreCheckInItem_Full.List
Module AssetPreCheckInItem_ExportGrid_DATA

#Region "Properties"

  Public Property CacheItem As DAL.Framework.CacheItem

#End Region

#Region "Functions"

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    If Helpers.APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True
  End Function

#End Region

End Module
End Namespace

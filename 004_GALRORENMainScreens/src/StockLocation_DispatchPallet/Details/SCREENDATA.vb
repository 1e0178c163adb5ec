' Holds the screen's main cache entry and its dispatch-load combo box entry. IsValid fails if
' either entry has lapsed, and it clears only the entry that lapsed.
Namespace StockLocation_DispatchPallet.Details
Module SCREENDATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing
  Public Property DispatchLoadIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If IsNothing(CacheItem) = True Then
      Return False

    ElseIf GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_DispatchPallet.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False

    ElseIf DispatchLoadIDComboBox_CACHEITEM IsNot Nothing AndAlso (GALROREN.Common.Helpers.APSV.DataLayer.DispatchLoad_SimpleList.CacheExists(DispatchLoadIDComboBox_CACHEITEM.CacheItemID) = False Or DispatchLoadIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
      DispatchLoadIDComboBox_CACHEITEM = Nothing
      Return False

    Else
      Return True

    End If

  End Function

End Module
End Namespace

' Tracks the cache entry that backs the movement dispatch-pallet grid and reports whether that
' entry can still be used.
Namespace StockLocation_DispatchPallet.Details
Module Movement_DispatchPalletGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If IsNothing(CacheItem) = True Then
      Return False
    ElseIf GALROREN.Common.Helpers.APSV.DataLayer.Movement_DispatchPalletList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    Else
      Return True
    End If

  End Function
End Module
End Namespace

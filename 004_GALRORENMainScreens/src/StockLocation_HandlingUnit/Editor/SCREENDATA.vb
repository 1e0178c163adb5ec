' Keeps one shared cache entry for the editor and tests whether it can still be used.
Namespace StockLocation_HandlingUnit.Editor
Module SCREENDATA


  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem


  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) Then
      Return (False)
    ElseIf ((Not GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnit.CacheExists(CacheItem.CacheItemID)) OrElse (CacheItem.ExpiryDateTime <= Date.Now)) Then
      CacheItem = Nothing
      Return (False)
    End If

    Return (True)

  End Function


End Module
End Namespace

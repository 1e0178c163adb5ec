' Holds one cache item per editor, shared as module state, and reports whether it can still be
' used.
Imports RalnoRo.WinForms.Datalayer
Imports RalnoRo.WinForms.Security

Namespace StockLocation_MoveDispatchPallet.Editor

  Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      ' An item whose cache entry is gone or whose expiry has passed is dropped, so later calls
      ' return False at the first check.
      If Not Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      Return True

    End Function

  End Module

End Namespace

' Keeps one shared cache entry for the editor. IsValid reports whether that entry still exists and
' has not expired, and clears it when it is stale.
Imports RalnoRo.WinForms.Framework
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace ConveyorAsset.Editor
  Module SCREENDATA

    Public Property CacheItem() As CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      ' Or evaluates both sides. Clearing the entry makes later calls return False at the null
      ' check.
      If Not DataLayer.ConveyorAsset.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module
End Namespace

' Keeps the cache entry for the title list grid and reports whether it is still usable. An entry
' that no longer exists or has expired is cleared.
Namespace Title.List
  Module Grid_DATA

#Region "Cache Management"

#Region "Cache Properties"
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region

    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf GALROREN.Common.Helpers.APSV.DataLayer.Title.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

#End Region

  End Module
End Namespace

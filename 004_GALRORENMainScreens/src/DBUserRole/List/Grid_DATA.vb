' Keeps one shared cache entry and reports whether it can still be used.
Imports GALROREN.Common.Helpers

Namespace DBUserRole.List
Module Grid_DATA

#Region "CacheItem"
  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    End If

    ' And evaluates both sides, so CacheExists runs even for an expired entry; a failed check
    ' clears the entry so later calls fail at the null check.
    If Not (APSV.DataLayer.DBUserRole.CacheExists(CacheItem.CacheItemID) And Date.Compare(CacheItem.ExpiryDateTime, Date.Now) > 0) Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function
#End Region

End Module
End Namespace

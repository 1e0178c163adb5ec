' Holds one shared cache item and treats it as valid only while it is set, still exists in the
' data layer's cache and is unexpired; a stale item is cleared.
Imports GALROREN.Common.Helpers


Namespace Movement_CheckedIn.Details

Friend Module Grid_DATA
  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    If Not GALROREN.Common.Helpers.APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
End Module

End Namespace

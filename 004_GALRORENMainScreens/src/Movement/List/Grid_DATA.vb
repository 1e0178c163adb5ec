' Keeps one module-wide cache handle for the movement list grid. IsValid reports whether the
' handle is set, still in the movement list cache and unexpired, and clears it when it is stale.
Imports GALROREN.Common

Namespace Movement.List
Friend Module Grid_DATA
    Public Property CacheItem As DAL.Framework.CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        Else
            ' As in the filter panel check, an expiry equal to the current time counts as stale.
            If (Not Helpers.APSV.DataLayer.Movement_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If
        End If
        Return True
    End Function
End Module

End Namespace

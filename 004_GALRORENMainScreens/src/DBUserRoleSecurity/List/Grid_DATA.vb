Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DBUserRoleSecurity.List

Module Grid_DATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Expired or vanished cache items are cleared so the next load fetches them again; an expiry
    ''' equal to now counts as expired. Written after RemoteServer.List's Grid_DATA.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) Or
          CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module

End Namespace

' Holds the screen's cached data entries and decides whether they can still be reused.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DBUserRoleSecurity.Editor
    Module SCREENDATA
        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' A Nothing main entry is invalid, but a Nothing combo-box entry is accepted; an entry
        ''' missing from its data-layer cache or past its expiry is cleared and reported invalid.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            ElseIf PermissionTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.PermissionType.CacheExists(PermissionTypeIDComboBox_CACHEITEM.CacheItemID) Or PermissionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                PermissionTypeIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        End Function


        Public Property PermissionTypeIDComboBox_CACHEITEM As CacheItem

    End Module
End Namespace

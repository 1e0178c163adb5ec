Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DBUser.Editor
    ''' <summary>
    ''' The loaded user and the lists of its combos (clients, locations, roles). Written after
    ''' DBUserRoleSecurity.Editor's SCREENDATA.
    ''' </summary>
    Module SCREENDATA
        ''' <summary>
        ''' The loaded user's cache entry. IsValid checks it first, and a Nothing value fails at
        ''' once.
        ''' </summary>
        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' The combo list entries are optional. IsValid passes one left at Nothing, and fails one
        ''' only when it is present but gone from its cache or expired.
        ''' </summary>
        Public Property ClientIDComboBox_CACHEITEM As CacheItem
        Public Property DefaultLocationIDComboBox_CACHEITEM As CacheItem
        Public Property UserRoleIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' A missing, removed or expired user gives False, and so does an expired combo list.
        ''' </summary>
        Public Function IsValid() As Boolean
            ' The checks run top to bottom and stop at the first failure, so one call clears at
            ' most one entry. For example, if the client and location lists have both expired, the
            ' first call clears the client entry, the second clears the location entry, and only a
            ' third call can return True.
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not APSV.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' The test is <=, so an entry whose ExpiryDateTime equals DateTime.Now already
                ' counts as expired. Clearing it makes the next call fail at the Nothing check
                ' without asking the cache again.
                CacheItem = Nothing
                Return False
            ElseIf ClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf DefaultLocationIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.Location.CacheExists(DefaultLocationIDComboBox_CACHEITEM.CacheItemID) Or DefaultLocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                DefaultLocationIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf UserRoleIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.DBUserRole.CacheExists(UserRoleIDComboBox_CACHEITEM.CacheItemID) Or UserRoleIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                UserRoleIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            ' Reached only when the user entry is present and live, and each combo entry is either
            ' Nothing or live.
            Return True
        End Function
    End Module
End Namespace

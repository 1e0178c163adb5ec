' Keeps one module-wide cache entry for this editor and checks whether it is still usable.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV

Namespace PickListItem_Unexpected.Editor
    Module SCREENDATA


        Public Property CacheItem As CacheItem


        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or evaluates both tests. An entry expiring exactly now counts as expired, and either
            ' failure clears the shared entry.
            If Not DataLayer.PickListItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function


    End Module




End Namespace

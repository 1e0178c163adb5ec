' Holds the screen's shared cache item and reports whether it is still usable, dropping it once it
' is missing or expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace AssetServiceItem_File.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.AssetServiceItem.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' It is cleared so that later calls return False at once.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If

    End Function

End Module
End Namespace

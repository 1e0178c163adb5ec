Imports GALROREN.Common.Helpers

Namespace Config.Editor
    ''' <summary>
    ''' The loaded Config row, shared by every instance of this screen. Written after
    ''' AssetServiceItem_Notes.Editor's SCREENDATA.
    ''' </summary>
    Friend Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' A missing or expired entry is dropped here so the next Refresh reloads it.
            If Not APSV.DataLayer.Config.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace

Namespace ClientPrice.List
Module Grid_DATA
#Region "Caching"
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not RENNONOR.DataLayer.ClientPrice_List.CacheExists(cacheItem.CacheItemID) Or cacheItem.ExpiryDateTime <= Date.Now Then
            cacheItem = Nothing
            Return False
        End If

        Return True
    End Function
#End Region
End Module
End Namespace

Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace AssetServiceItem_File.Editor
''' <summary>
''' Management of the datasource being used to populate the grid
''' </summary>
Module Grid_DATA

#Region "Properties"
    ''' <summary>
    ''' Get/Set of datasource cacheitem.
    ''' </summary>
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
#End Region

#Region " Validation "
    ''' <summary>
    ''' Checks the existance &amp; expiry datetime of the datasource cacheitem
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' Clears the cached item when it is gone from the store or has reached its expiry time, so
        ' the next call returns False on the Nothing check.
        If (APSV.DataLayer.AssetServiceFile.CacheExists(CacheItem.CacheItemID) = False) OrElse
            (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
#End Region

End Module
End Namespace

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace AssetCheckIn.Editor
Friend Module SCREENDATA

  Public Property CacheItem() As CacheItem

#Region " Public Methods "
  ''' <summary>
  ''' Returns False, and clears CacheItem, when there is no item, when the data layer no longer
  ''' holds the cache entry, or when expiry has been reached. An expiry equal to Date.Now already
  ''' counts as expired.
  ''' </summary>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    '// Enhancement:  refresh screen when the underlying cached data changes automatically
    '// Check if the cache exists and if the cache is past its expiry datetime.
    '// NOTE:
    '//   Return False to force a re-read of the underlying datasource and retest/revalidation)
    If Not APSV.DataLayer.AssetCheckIn.CacheExists(CacheItem.CacheItemID) _
    Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function
#End Region

End Module
End Namespace

Namespace Asset.Selector
Module Grid_DATA
     ''' <summary>
     ''' Used to store cache loading and retrieval activities.
     ''' </summary>
     Public Property CacheItem As Common.DAL.Framework.CacheItem = nothing

     ''' <summary>
     ''' Used to test the validity of the grid's data source.
     ''' The data source is the cached table data and it can vanish,
     ''' becoming invalid.  The data source becomes invalid for one of two reasons.
     ''' 1) The data has expired.
     ''' 2) The cache record no longer exists.
     ''' </summary>
     Public Function IsValid() As Boolean

          ' Checked first so CacheItemID and ExpiryDateTime are never read from Nothing.
          If cacheitem is nothing Then
               Return False

          ElseIf Common.Helpers.APSV.DataLayer.Asset_Search.CacheExists(CacheItem.CacheItemID) = False _
          OrElse CacheItem.ExpiryDateTime <= Date.Now() Then
               ' Cleared so later calls return False at once without another cache lookup; an
               ' expiry equal to now already counts as expired.
               cacheitem = nothing
               Return False

          end if

          Return True

     End Function
End Module
End Namespace

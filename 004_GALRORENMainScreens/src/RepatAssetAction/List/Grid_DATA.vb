Namespace RepatAssetAction.List
Friend Module Grid_DATA

#Region "Grid_DATA_.vb - Cache Object for Grid_DATA"

#Region "Property"

#Region "In-Memory Cache"

#Region "Property Interceptor"

  ''' <summary>
  ''' Module-level, so this list screen holds one grid cache entry; Nothing means no grid data is
  ''' cached.
  ''' </summary>
  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

#End Region ' Property Interceptor

#End Region ' In-Memory Cache

#End Region ' Property

#Region "CacheItem Validate Booleans"
  'Use these checks when checking for cache item presence
  'Be convention on syntax, word parsing

  Public Function IsValid() As Boolean

    'Only check to see if CacheItem exists
    If CacheItem Is Nothing Then Return False

    'Always check cache and time
    If Not GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheExists(CacheItem.CacheItemID) Or
      CacheItem.ExpiryDateTime <= DateTime.Now Then
      'remove item
      CacheItem = Nothing
      ' Clearing the entry makes later calls return False at the Nothing check until a new
      ' CacheItem is assigned.
      Return False

    Else
      'close enough
      Return True

    End If

  End Function


#End Region 'CacheItem Validate Booleans

#End Region ' Grid_DATA_.vb - Cache Object for Grid_DATA

End Module
End Namespace

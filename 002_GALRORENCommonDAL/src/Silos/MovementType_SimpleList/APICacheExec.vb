' Holds the cache collection that Get prunes, searches and extends. The default indexer is True
' only when exactly one item has the ID.
Imports GALROREN.Common.Helpers

Namespace Silos.MovementType_SimpleList

Partial Public Class API
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "MovementType_SimpleList"

  Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return (From item In CacheItemList
      Where item.CacheItemID = id).Count = 1

    End Get
  End Property

End Class

End Namespace

' Holds the credentials and the cache list shared by this partial API class's data methods, such
' as Save.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContract_CheckIn
Partial Public Class API

   Private ReadOnly _appDbCredentials As AppDBCredentials

   Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "ServiceContract_CheckIn"

   Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
         ' Returns True only when exactly one cache item has this id; no match or duplicate ids
         ' give False.
         Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
   End Property

   Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

   End Sub

End Class
End Namespace

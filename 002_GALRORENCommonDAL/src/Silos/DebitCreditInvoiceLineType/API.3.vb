Imports System.Collections.Concurrent

Namespace Silos.DebitCreditInvoiceLineType

  Partial Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Items are added and removed concurrently by Get calls on this instance.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DebitCreditInvoiceLineType"

    ''' <summary>
    ''' True only when exactly one item has this ID. Two items sharing a tick ID read as absent.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (CacheItemList.Where(
                    Function(item) item.CacheItemID = id).Count = 1)
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
  End Class

End Namespace

' Holds the database credentials and the shared list of cached query results. Get searches that
' list, drops expired items from it and adds new results to it.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework

Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLine_DispatchApprovalList
    Partial Public Class API


        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SalesOrderLine_DispatchApprovalList"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Returns True only when exactly one cached item has this ID. No match, or a
                ' duplicate ID, gives False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

    End Class
End Namespace

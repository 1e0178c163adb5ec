' Caches the dispatch order type list, which the stored procedure returns without any parameters,
' and fetches it again only when no unexpired entry is held. API.Get drops expired entries and
' reuses the remaining entry with the latest expiry. When no entry remains, it fills a DataTable
' from the procedure, trims it to the configured row limit and stores it. The cached item itself
' is returned rather than a filtered copy, so all callers share the same object and table. Fields
' names the two result columns.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrderType
    ''' <summary>
    ''' Each API instance owns one cache shared by all its callers, and the constructor's
    ''' credentials are used for every fetch.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DispatchOrderType"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Exactly one entry with this ID gives True; no entry or duplicate entries give
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem

            Dim newCacheItem As New CacheItem
            newCacheItem.ProcName = "usp_GetDispatchOrderType"
            newCacheItem.RootName = "DispatchOrderType"
            newCacheItem.RootDisplayName = "DispatchOrderType"
            Dim pid As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try

                ' Takes each item out once and re-adds only unexpired ones, leaving only live
                ' entries.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                ' With no parameters, any live entry can answer the request; the one with the
                ' latest expiry is taken.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    newCacheItem = cachedItem
                    Exit For
                Next

                ' Still Nothing means the cache was empty after expiry, so the list is fetched.
                If newCacheItem.MasterData Is Nothing Then

                    newCacheItem.CacheItemID = Date.Now.Ticks
                    newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderType)

                    newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderType)
                    newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderType)

                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim proc_cache As New DataTable
                    Dim id As Long = Date.Now.Ticks

                    ' SQLParameters is empty here, so the procedure runs with no arguments.
                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception and is reported through Finalise in
                        ' the general catch.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Retrieve proc data.
                        command = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newCacheItem.QueryTimeout,
                                .CommandText = newCacheItem.ProcName
                            }

                        command.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = command
                        proc_cache.BeginLoadData()
                        adapter.Fill(proc_cache)
                        proc_cache.EndLoadData()

                        ' Check whether the data set is too big. Trim if necessary.
                        ' Cannot use TAKE on data tables - must convert to row enumerable collection.
                        Dim RowCount As Integer
                        RowCount = proc_cache.Rows.Count
                        ' Rows beyond MaxRows are cut off and IsMaxRows is set, which makes the
                        ' max-rows handler run on this fetch and on every later reuse.
                        If RowCount > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            proc_cache = proc_cache.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' Cache
                        newCacheItem.MasterData = proc_cache
                        CacheItemList.Add(newCacheItem)

                        newCacheItem.Finalise(pid, id)

                    Catch sq As SqlException

                        ' SQL errors reach Finalise in a different argument position from other
                        ' exceptions.
                        newCacheItem.Finalise(pid, id, Nothing, Nothing, sq)

                    Catch ex As Exception

                        newCacheItem.Finalise(pid, id, Nothing, ex)

                    Finally
                        ' The connection and adapter are released whether or not the fetch
                        ' succeeded.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed fetch is returned before the max-rows handler runs.
                    If Not newCacheItem.Success Then
                        Return newCacheItem
                    End If

                End If

                If newCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                ' This is the cache entry itself, not a copy, so changes a caller makes to its
                ' MasterData are seen by later callers.
                Return newCacheItem

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter)
            End Get
        End Property

        ''' <summary>
        ''' Always empty here, because SQLParameters is empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

        Public Sub New()
            'Used by Linq Functions

        End Sub
    End Class

    Public Module Fields
        Public DISPATCHORDERTYPEID As String = "DISPATCHORDERTYPEID"
        Public DISPATCHORDERTYPENAME As String = "DISPATCHORDERTYPENAME"

    End Module
End Namespace

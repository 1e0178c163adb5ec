' Fetches the invoice frequency table through the usp_GetInvoiceFrequency stored procedure and
' caches the loaded tables in memory on each API instance. Get first removes expired entries from
' the cache. If any entry remains, it returns the one with the latest expiry. Otherwise it opens a
' connection with the constructor's credentials, fills a DataTable, trims it to the configured row
' limit and caches the new entry. The procedure takes no parameters, so any live entry can answer
' any call. Optional UI callbacks surround the database work and report truncated results.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.InvoiceFrequency

    Public Class API

        ''' <summary>
        ''' Supplies server, database and login for every connection that Get opens on this
        ''' instance.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' The cache shared by every Get call on this instance. BlockingCollection makes Add and
        ''' TryTake safe across threads. With its default queue, TryTake removes the oldest entry
        ''' and Add appends at the back.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceFrequency.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Silos.InvoiceFrequency.CacheItem)

        Friend Property CacheName As String = "InvoiceFrequency"

        ''' <summary>
        ''' Default property, so api(id) calls it. It is True only when exactly one cached entry has
        ''' that CacheItemID; no match or two entries sharing a tick-based ID give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                            Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get]() As GALROREN.Common.DAL.Silos.InvoiceFrequency.CacheItem

            Dim cacheEntry As New GALROREN.Common.DAL.Silos.InvoiceFrequency.CacheItem
            cacheEntry.ProcName = "usp_GetInvoiceFrequency"
            cacheEntry.RootName = "InvoiceFrequency"
            cacheEntry.RootDisplayName = "InvoiceFrequency"

            Dim xmlFname As String = Nothing

            ' Updated on every call, whether or not the cache is hit.
            LastActivityDateTime = Date.Now

            Try

                'Housekeeping
                For i As Integer = 1 To CacheItemList.Count
                    ' Count is read once when the loop starts, so each entry present then is taken
                    ' exactly once. It is put back at the back only if its ExpiryDateTime is still
                    ' in the future; an entry expiring exactly now is dropped.
                    Dim item As GALROREN.Common.DAL.Silos.InvoiceFrequency.CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Attempt to get the latest valid cache item
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)
                    ' Newest expiry comes first, so the first entry is the one used. Without
                    ' parameters every entry holds the same result, so no matching is needed.
                    cacheEntry = item
                    Exit For
                Next

                'Get the data afresh from the DB
                If cacheEntry.MasterData Is Nothing Then

                    ' A fresh entry's ID is the current tick count. Timeout, expiry minutes and
                    ' row limit come from DataLayer settings keyed by this procedure.
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    cacheEntry.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetInvoiceFrequency)
                    cacheEntry.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetInvoiceFrequency)
                    cacheEntry.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetInvoiceFrequency)

                    Dim oConnection As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim table As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Parameters gets one list, and the command below gets a separate list from a
                    ' second read of SQLParameters. Both are empty here.
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try
                        'Get the data
                        ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception carrying the connection's
                        ' error text, so the general Catch finalises the entry as failed.
                        If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConnection.ConnectionError)
                        End If
                        command = New SqlCommand() With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}

                        command.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        Dim retCount As Integer = table.Rows.Count

                        ' Example: with MaxRows 500, a 620-row result sets IsMaxRows and keeps the
                        ' first 500 rows, while exactly 500 rows is not flagged.
                        If retCount > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            table = table.AsEnumerable().Take(cacheEntry.MaxRows).CopyToDataTable()
                        End If

                        cacheEntry.MasterData = table
                        ' Reached only after a successful fill, so a failed load never enters the
                        ' cache.
                        CacheItemList.Add(cacheEntry)
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other errors go into different Finalise arguments.
                        ' xmlFname stays Nothing in all three calls.
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheEntry.Finalise(xmlFname, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Success is read only after Finalise has run. A failed entry returns here,
                    ' before the max-rows callback, but the outer Finally still hides the
                    ' hourglass.
                    If Not cacheEntry.Success Then
                        Return cacheEntry
                    End If

                End If

                If cacheEntry.IsMaxRows Then
                    ' Fires for truncated entries, whether they came from the cache or were just
                    ' loaded.
                    HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                Return cacheEntry

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' called.
                HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' Returns a new list holding the same parameters that SQLParameters builds.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class

End Namespace

Namespace Silos.InvoiceFrequency

    Public Module Fields

        Public INVOICEFREQUENCYID As String = "INVOICEFREQUENCYID"
        Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
    End Module
End Namespace

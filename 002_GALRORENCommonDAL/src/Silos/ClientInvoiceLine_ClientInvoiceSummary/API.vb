Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceLine_ClientInvoiceSummary
''' <summary>
''' Loads ClientInvoiceLine_ClientInvoiceSummary rows by ClientInvoiceID and keeps each result in
''' CacheItemList until its ExpiryDateTime passes.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The cache item list is an instance of BlockingCollection. BlockingCollection is suitable for use in multi-threaded
    ''' scenarios.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' The cache name
    ''' </summary>
    Friend Property CacheName As String = "ClientInvoiceLine_ClientInvoiceSummary"

    ''' <summary>
    ''' Determines presence of cache entry based on the unique Cache_ID.
    ''' </summary>
    ''' <param name="id">The unique ID of the cache entry.</param>
    ''' <returns>Boolean indicating presence of cache item based on Cache_ID.</returns>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID, so a missing ID and a duplicated ID
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Parses the underlying SQL dataset looking for the specified parameter values. Repurposes cache entries with a new
    ''' data structure if the data specifiedd is found. If the data is found, the cached data is updated to the value of
    ''' the original dataset and the data parsed against parameters is updated to represent the new parameters. The
    ''' modified cache is returned.
    ''' </summary>
    ''' <param name="ClientInvoiceID">
    ''' ClientInvoiceID filter
    ''' </param>
    ''' <returns>
    ''' Cache Item containing data specified by the requested parameters.
    ''' </returns>
    Public Function [Get](
Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

        Dim cacheItemBase As CacheItem
        ' A new entry has no MasterData, which is how a cache miss is told apart from a hit below.
        Dim cacheEntry As New CacheItem(ClientInvoiceID) With {
            .ProcName = "usp_GetClientInvoiceLine_ClientInvoiceSummary",
            .RootName = "ClientInvoiceLine_ClientInvoiceSummary",
            .RootDisplayName = "ClientInvoiceLine_ClientInvoiceSummary"}
        Dim parentName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Remove items which have expired
            For pass As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then
                    CacheItemList.Add(expiredItem)
                End If
            Next

            ' Have we already loaded an identical call?
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are visited latest expiry first, so the freshest match is reused.
                ' Truncated and complete entries alike need an exact ClientInvoiceID match.
                If cachedItem.IsMaxRows Then

                    If Not ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then
                        Continue For
                    End If

                    cacheEntry = cachedItem

                    Exit For

                Else

                    If ExactMatch(cachedItem.ClientInvoiceID, ClientInvoiceID) Then

                        cacheEntry = cachedItem
                        Exit For

                    End If

                End If
            Next

            ' MasterData is still Nothing only on a miss. A hit skips the settings lookups, the
            ' query and the hourglass.
            If cacheEntry.MasterData Is Nothing Then

                cacheEntry.CacheItemID = DateTime.Now.Ticks

                ' Query Timeout
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(21708)

                ' Cache Expiry
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(21708)

                ' Max Rows
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(21708)

                ' Connect
                Dim dc As New Connection

                ' SQL
                Dim sqlCmd As SqlCommand

                ' Data Adapter
                Dim da As New SqlDataAdapter

                ' Datatable
                Dim dt As New DataTable

                ' Start the clock (for timing SQL requirement).
                Dim start As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on each read, so this list and the one added to
                ' the command are separate.
                cacheEntry.Parameters = cacheEntry.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as a plain Exception carrying ConnectionError, so it
                    ' is finalised through the general catch.
                    If dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(dc.ConnectionError)
                    End If

                    sqlCmd = New SqlCommand With {
                        .Connection = dc.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheEntry.QueryTimeout,
                        .CommandText = cacheEntry.ProcName
                    }

                    sqlCmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    da.SelectCommand = sqlCmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim RowCount As Integer = dt.Rows.Count
                    ' Keeps the first MaxRows rows and flags the entry. For example, MaxRows 500
                    ' and 620 returned rows leaves 500 rows with IsMaxRows True.
                    If RowCount > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = (From row In dt.AsEnumerable Take cacheEntry.MaxRows).CopyToDataTable()
                    End If

                    ' Only a load that gets this far is cached. A failed load is never added, so
                    ' the next call queries again.
                    cacheEntry.MasterData = dt

                    ' Add to local cache
                    CacheItemList.Add(cacheEntry)

                    ' Close out the cache entry with success and timings.
                    cacheEntry.Finalise(parentName, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException must stay caught before Exception, or it would land in the
                    ' general branch and the other argument slot.
                    cacheEntry.Finalise(parentName, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheEntry.Finalise(parentName, start, Nothing, ex, Nothing, False)
                Finally
                    dc?.CloseConn()
                    dc.Dispose()
                    da.Dispose()
                End Try

                If cacheEntry.Success = False Then Return cacheEntry

            End If

            If cacheEntry.IsMaxRows Then
                ' Also raised on cache hits, so callers hear about truncation every time the entry
                ' is returned.
                APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            cacheItemBase = cacheEntry

        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

        ' Return the cache item
        Return cacheItemBase

    End Function

End Class
End Namespace

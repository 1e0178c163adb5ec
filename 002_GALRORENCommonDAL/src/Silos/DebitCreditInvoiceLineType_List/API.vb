' Fetches debit/credit invoice line types for an optional invoice type through a stored procedure,
' and caches each result in memory on the API instance. Get first drops expired cache items. It
' then reuses an unexpired item whose InvoiceTypeID matches the request, and returns that shared
' item itself. Only on a miss does it open a connection, fill a DataTable, trim it to the row
' limit and add the new item to the cache.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DebitCreditInvoiceLineType_List
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Every Get on this instance shares this list. Items join it only after a successful fetch and
    ''' leave it only when found expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DebitCreditInvoiceLineType_List"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this ID, which Get takes from the
            ' clock ticks at fetch time.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional ByVal InvoiceTypeID As Integer? = Nothing
        ) As CacheItem

        ' Starts as a blank item carrying the request; a cache hit replaces it, or the query below
        ' fills it.
        Dim cachedData As New CacheItem(InvoiceTypeID)

        cachedData.ProcName = "usp_GetDebitCreditInvoiceLineType_List"
        cachedData.RootName = "DebitCreditInvoiceLineType_List"
        cachedData.RootDisplayName = "DebitCreditInvoiceLineType_List"

        Dim exceptionMessage As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' One pass over the items present at the start: each is taken out and put back only if
            ' unexpired. A failed TryTake re-adds nothing.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Items with the latest expiry are tried first, so the newest matching fetch wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    If ExactMatch(item.InvoiceTypeID, InvoiceTypeID) Then
                        cachedData = item
                        Exit For
                    End If
                Else
                    If ExactMatch(item.InvoiceTypeID, InvoiceTypeID) Then
                        cachedData = item
                        Exit For
                    End If
                End If

            Next

            ' No cached item matched, so this item is filled by the procedure and becomes the new
            ' cache entry.
            If cachedData.MasterData Is Nothing Then

                cachedData.CacheItemID = DateTime.Now.Ticks

                ' Timeout, expiry minutes and row limit are read for this procedure on every
                ' fetch.
                cachedData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_List)
                cachedData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_List)
                cachedData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_List)

                Dim myConnection As Connection = New Connection
                Dim dataCommand As SqlCommand
                Dim dataAdapter As SqlDataAdapter = New SqlDataAdapter
                Dim dataTable As DataTable = New DataTable

                Dim callStartDateTime As Long = DateTime.Now.Ticks

                ' SQLParameters builds new objects on each read, so the command gets its own set;
                ' a SqlParameter cannot belong to two parameter collections.
                cachedData.Parameters = cachedData.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a general exception and lands in the second Catch.
                    If Not myConnection.OpenConn(
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password) Then Throw New Exception(myConnection.ConnectionError)

                    dataCommand = New SqlCommand With {.Connection = myConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cachedData.QueryTimeout, .CommandText = cachedData.ProcName}
                    dataCommand.Parameters.AddRange(cachedData.SQLParameters.ToArray())
                    dataAdapter.SelectCommand = dataCommand
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept; a MaxRows of Nothing is never exceeded, so the table
                    ' stays whole.
                    If dataTable.Rows.Count > cachedData.MaxRows Then
                        cachedData.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable.Take(cachedData.MaxRows.Value).CopyToDataTable
                    End If

                    cachedData.MasterData = dataTable

                    ' Reached only after a successful fill, so failed queries are not cached.
                    CacheItemList.Add(cachedData)

                    cachedData.Finalise(exceptionMessage, callStartDateTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    cachedData.Finalise(exceptionMessage, callStartDateTime, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    cachedData.Finalise(exceptionMessage, callStartDateTime, Nothing, ex, Nothing, False)

                Finally

                    myConnection?.CloseConn()
                    myConnection.Dispose()
                    dataAdapter.Dispose()

                End Try

                ' A failure returns at once and skips the max-rows callback.
                If cachedData.Success = False Then Return cachedData

            End If

            ' Also fires on cache hits, because IsMaxRows is stored on the cached item.
            If cachedData.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cachedData)

            Return cachedData

        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class
End Namespace

' Fetches a simple list of debit/credit invoice line types through a stored procedure, filtered by
' an optional ID and by credit and debit flags. Each result is cached in memory on this API
' instance. Get drops expired items, then looks for a cached item able to serve the request. Only
' on a miss does it query, trim to the row limit and cache the new item. Every successful result,
' cached or fresh, goes through ApplyLinq, which returns a new item holding only the requested
' rows.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DebitCreditInvoiceLineType_SimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Every Get on this instance shares this list. Items join it only after a successful fetch and
    ''' leave it only when found expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DebitCreditInvoiceLineType_SimpleList"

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
        Optional ByVal DebitCreditInvoiceLineTypeID As Integer? = Nothing,
        Optional ByVal IsCredit As Boolean = False,
        Optional ByVal IsDebit As Boolean = False
        ) As CacheItem

        Dim cachedData As New CacheItem(DebitCreditInvoiceLineTypeID, IsCredit, IsDebit)

        cachedData.ProcName = "usp_GetDebitCreditInvoiceLineType_SimpleList"
        cachedData.RootName = "DebitCreditInvoiceLineType_SimpleList"
        cachedData.RootDisplayName = "DebitCreditInvoiceLineType_SimpleList"

        Dim exceptionMessage As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' One pass over the items present at the start: each is taken and put back only if
            ' unexpired; a failed TryTake re-adds nothing.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Items with the latest expiry are tried first.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows Then
                    ' A truncated result may lack rows that a narrower request needs, so it is
                    ' reused only when all three parameters match exactly.
                    If ExactMatch(item.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID) _
                        AndAlso ExactMatch(item.IsCredit, IsCredit) _
                        AndAlso ExactMatch(item.IsDebit, IsDebit) Then
                        cachedData = item
                        Exit For
                    End If
                Else
                    ' A complete result serves any request at least as narrow. For example, an
                    ' item fetched with no ID and both flags False matches a request for ID 7 with
                    ' IsCredit True, and ApplyLinq then filters its rows down.
                    If (item.DebitCreditInvoiceLineTypeID Is Nothing OrElse ExactMatch(item.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID)) _
                   AndAlso (item.IsCredit = False OrElse item.IsCredit = IsCredit) _
                   AndAlso (item.IsDebit = False OrElse item.IsDebit = IsDebit) Then
                        cachedData = item
                        Exit For
                    End If

                End If

            Next

            ' No item could serve the request, so this item is filled by the procedure and cached.
            If cachedData.MasterData Is Nothing Then

                cachedData.CacheItemID = DateTime.Now.Ticks

                cachedData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_SimpleList)
                cachedData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_SimpleList)
                cachedData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDebitCreditInvoiceLineType_SimpleList)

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

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
                    ' rows are kept; a MaxRows of Nothing leaves the table whole.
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

                ' A failure returns the unfiltered item at once, skipping both the callback and
                ' ApplyLinq.
                If cachedData.Success = False Then Return cachedData

            End If

            If cachedData.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cachedData)

            ' The caller gets a filtered copy rather than the cached item, so the cache's
            ' MasterData is only read.
            Return cachedData.ApplyLinq(DebitCreditInvoiceLineTypeID, IsCredit, IsDebit)

        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class
End Namespace

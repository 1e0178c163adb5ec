' Runs a stored procedure that returns the repatriated sales-order-line report for an optional
' sales order, and keeps the results in a per-instance in-memory cache. Each call to Get first
' drops expired entries and then looks for a cached entry whose SalesOrderID matches the request,
' newest expiry first. On a miss it reads the timeout, expiry and row limit for this procedure,
' fills a DataTable, cuts it to the row limit and adds the entry to the cache. The hourglass and
' max-rows callbacks on APSV are raised around this work.
Imports Microsoft.Data.SqlClient
Imports System.Threading
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Namespace Silos.SalesOrderLine_Repatriated_ReportList

    Public Class API

#Region "Fields"

        ''' <summary>
        ''' Server, database, user name and password come from here for every database call this
        ''' instance makes.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds every cached result for this instance and is shared by all Get calls on it. As a
        ''' BlockingCollection it can be taken from and added to from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_Repatriated_ReportList"

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Default Indexer"

        ''' <summary>
        ''' True only when exactly one cached entry has this ID. IDs come from DateTime.Now.Ticks,
        ''' so two entries created in the same tick would make this return False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region


#Region "Methods - GetData"

        ''' <summary>
        ''' A cached entry is returned when one matches. Otherwise the procedure is run and a new
        ''' entry is built. Callers should check Success on the result before using MasterData.
        ''' </summary>
        Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
            ' create a new item to cache
            Dim item As New CacheItem(SalesOrderID) With {
                    .ProcName = "usp_GetSalesOrderLine_Repatriated_ReportList",
                    .RootName = "SalesOrderLine_Repatriated_ReportList",
                    .RootDisplayName = "SalesOrderLine_Repatriated_ReportList"
               }
            Dim userError As String = Nothing
            ' record last activity for timeout purposes
            APSV.LastActivityDateTime = DateTime.Now
            ' The outer Finally hides the hourglass on every exit, including cache hits where
            ' ShowDALHourGlass was never invoked.
            Try
                ' remove timed out queries
                For i As Integer = 1 To CacheItemList.Count
                    ' BlockingCollection uses a queue by default, so TryTake removes the oldest
                    ' entry and Add puts it at the back. Looping Count times visits each entry
                    ' once and keeps only those whose ExpiryDateTime is still in the future. For
                    ' example, three entries with one expired leaves two.
                    Dim cacheItemToRemove As CacheItem = Nothing
                    If CacheItemList.TryTake(cacheItemToRemove) AndAlso cacheItemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cacheItemToRemove)
                Next
                ' check to see if we already cached this data in this session 
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
                    ' when the CacheItem has no rows we are only interested in one also with no rows
                    If cachedItem.IsMaxRows Then
                        ' Both branches apply the same SalesOrderID test. Because the loop runs in
                        ' descending ExpiryDateTime order, the match with the latest expiry is
                        ' reused.
                        If ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            item = cachedItem
                            Exit For
                        End If
                    Else
                        If ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                            item = cachedItem
                            Exit For
                        End If
                    End If
                Next
                ' A reused entry already holds MasterData, so this block runs only for a new
                ' entry.
                If item.MasterData Is Nothing Then
                    ' The tick count gives the new entry the ID that the default indexer looks up.
                    item.CacheItemID = DateTime.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Repatriated_ReportList)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Repatriated_ReportList)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Repatriated_ReportList)
                    Dim dbService As New Connection
                    Dim command As SqlCommand
                    Dim adaptor As New SqlDataAdapter
                    Dim resultTable As New DataTable
                    ' The start time in ticks is handed to Finalise along with the outcome.
                    Dim queryStarted As Long = DateTime.Now.Ticks
                    ' Each read of SQLParameters builds a new list, so this copy stored on the
                    ' item is a different list object from the one added to the command below.
                    item.Parameters = item.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not dbService.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' This is caught by the general Exception handler below, so a
                            ' connection failure is finalised like any non-SQL error.
                            Throw New Exception(dbService.ConnectionError)
                        End If
                        ' Set up command object
                        command = New SqlCommand With {
                            .Connection = dbService.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        adaptor.SelectCommand = command

                        ' return data
                        resultTable.BeginLoadData()
                        adaptor.Fill(resultTable)
                        resultTable.EndLoadData()
                        ' truncate datatable to maxRowsToReturn
                        Dim rowsCount As Integer = resultTable.Rows.Count
                        ' Example: 1,200 rows with MaxRows 1,000 sets IsMaxRows and keeps the
                        ' first 1,000 rows. Exactly 1,000 rows are kept whole and the flag stays
                        ' False.
                        If rowsCount > item.MaxRows Then
                            item.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If
                        ' set the underlying master dataset for this cache item
                        item.MasterData = resultTable
                        ' add this item to the cache
                        CacheItemList.Add(item)
                        ' The entry joins the cache only after Fill returns. A query that throws
                        ' is therefore never cached, and the next call runs it again.
                        item.Finalise(userError, queryStarted, , , , False)
                    Catch ex As SqlException
                        ' SQL errors go to a different Finalise argument slot than other
                        ' exceptions, so the two kinds are recorded apart.
                        item.Finalise(userError, queryStarted, , , ex, False)
                    Catch ex As Exception
                        item.Finalise(userError, queryStarted, , ex, , False)
                    Finally
                        ' The connection is closed and disposed whether the query succeeded or
                        ' not.
                        If dbService IsNot Nothing Then dbService.CloseConn()
                        dbService.Dispose()
                        adaptor.Dispose()
                    End Try
                    ' A failed entry goes back to the caller at once, without the max-rows
                    ' callback.
                    If item.Success = False Then Return item
                End If
                ' This runs for new and reused entries alike, so a truncated cached result raises
                ' the callback again on each hit.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
                Return item
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace

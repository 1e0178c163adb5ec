' Serves the rows of one stored procedure through an in-memory cache keyed by an optional action
' ID. Each Get call first drops expired entries from the shared list, then looks for a cached item
' whose ID matches the request. Only if none matches does it open a connection, run the procedure,
' cut the rows down to the configured cap and add the filled item to the list. The list belongs to
' the API instance, so every Get on the same object shares and changes it. Hourglass callbacks
' bracket the work, and the hide callback runs in an outer Finally on every path.
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatAssetActionList
    Public Class API


        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_RepatAssetActionList"
        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, so no match or a duplicate
        ''' ID both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal RepatAssetActionID As Integer? = Nothing) As CacheItem

            ' The new item carries the requested ID and is the one filled and cached if no
            ' existing entry matches.
            Dim result As New CacheItem(RepatAssetActionID)
            result.ProcName = "usp_GetSalesOrderLine_RepatAssetActionList"
            result.RootName = "SalesOrderLine_RepatAssetActionList"
            result.RootDisplayName = "SalesOrderLine_RepatAssetActionList"

            Dim resultSpecified As String = Nothing

            ' The activity time is stamped on every call, including calls that are served from
            ' cache.
            APSV.LastActivityDateTime = System.DateTime.Now

            Try

                'Delete any expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Count is read once when the loop starts, so each item is taken once and put
                    ' back only if it has not expired; the queue order means re-added items go to
                    ' the back.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
                Next

                'Fetch the specific cache item if it exists
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Both branches take the first item whose ID matches exactly, and the
                    ' descending expiry order makes the most recently loaded match win.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                            Continue For
                        End If
                        result = item
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                'Load the data (if necessary)
                If result.MasterData Is Nothing Then
                    ' Current ticks become the ID that CacheExists looks up.
                    result.CacheItemID = System.DateTime.Now.Ticks
                    ' Timeout, expiry and row cap are all looked up per procedure from the data
                    ' layer before the query runs.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionList)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionList)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionList)

                    Dim conn As New Connection, cmd As SqlCommand, adp As New SqlDataAdapter, t As New DataTable
                    Dim start As Long = System.DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command below gets a
                    ' different list from the one recorded here.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised with the connection's error text, which the
                        ' general Catch passes to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        adp.SelectCommand = cmd

                        ' Load mode suspends notifications and constraint checks while Fill adds
                        ' rows, and EndLoadData turns them back on.
                        t.BeginLoadData()
                        adp.Fill(t)
                        t.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
                        ' first 500 rows are kept; with MaxRows 0, Take gives no rows,
                        ' CopyToDataTable throws, and the general Catch records it.
                        If t.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            t = t.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = t
                        ' Only a successful fill reaches here, so failed loads are returned to the
                        ' caller but never cached.
                        CacheItemList.Add(result)
                        result.Finalise(resultSpecified, start, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors go into a separate Finalise argument from other exceptions,
                        ' so the caller can tell them apart.
                        result.Finalise(resultSpecified, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(resultSpecified, start, Nothing, ex, Nothing, False)
                    Finally
                        ' The connection and adapter are closed and disposed whether the fill
                        ' succeeded or failed.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adp.Dispose()
                    End Try
                    ' A failed load returns early and skips the max-rows handler, while the outer
                    ' Finally still runs.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                'return the data
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                ' Cache hits and fresh loads both reach this point, so a truncated result fires
                ' the max-rows handler each time it is returned.
                [Get] = result

            Finally
                ' This runs even on a cache hit, where the show callback was never invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace

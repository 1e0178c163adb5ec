' Answers FailureCategory_ByServiceItem requests from a cache held by each API instance, running
' the stored procedure only on a miss. Get drops expired entries, then searches the rest, newest
' expiry first. On a miss it fills a DataTable, caps it at MaxRows and adds it to the cache. A
' successful result then passes through ApplyLinq, which returns a new item filtered by failure
' code instead of the cached object.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.FailureCategory_ByServiceItem
Public Class API
    ''' <summary>
    ''' Unbounded and shared by every Get on this instance. BlockingCollection defaults to a
    ''' ConcurrentQueue, and the expiry sweep in Get depends on that order.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "FailureCategory_ByServiceItem"

#Region "Cache Interface"
    ''' <summary>
    ''' True only when exactly one entry has the ID, so two entries created in the same tick would
    ''' report False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructor"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    Public Function [Get](Optional CompositeFailureCode As String = Nothing, Optional ServiceItemID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As CacheItem
        Dim requestItem As New CacheItem(CompositeFailureCode, ServiceItemID, SalesOrderLineID)
        requestItem.ProcName = "usp_GetFailureCategory_ByServiceItem"
        requestItem.RootName = "FailureCategory_ByServiceItem"
        requestItem.RootDisplayName = "FailureCategory_ByServiceItem"
        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Now

        Try
            ' Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' The default queue takes from the front and adds to the back, so Count passes
                ' check each entry once. An entry is kept only while its ExpiryDateTime is later
                ' than Now.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
            Next

            ' Look for a matching cache item
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry may lack rows the filter needs, so it serves only an identical
                ' request. A complete entry cached with no code holds every code for its service
                ' item and sales order line, so it serves any code. Example: cached (Nothing, 5,
                ' 7) serves ("AB1", 5, 7), but cached ("AB1", 5, 7) does not serve ("CD2", 5, 7).
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.CompositeFailureCode, CompositeFailureCode) AndAlso GeneralHelpers.ExactMatch(cachedItem.ServiceItemID, ServiceItemID) AndAlso GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                        requestItem = cachedItem
                        Exit For
                    End If
                ElseIf (cachedItem.CompositeFailureCode Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.CompositeFailureCode, CompositeFailureCode)) AndAlso GeneralHelpers.ExactMatch(cachedItem.ServiceItemID, ServiceItemID) AndAlso GeneralHelpers.ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                    requestItem = cachedItem
                    Exit For
                End If
            Next

            If requestItem.MasterData Is Nothing Then
                requestItem.CacheItemID = Now.Ticks
                requestItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFailureCategory_ByServiceItem)
                requestItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFailureCategory_ByServiceItem)
                requestItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFailureCategory_ByServiceItem)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                Dim startTicks As Long = Now.Ticks

                requestItem.Parameters = requestItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' OpenConn reports failure by returning False. Raising its error text sends it
                    ' to the Catch below, which records it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = requestItem.QueryTimeout, .CommandText = requestItem.ProcName}
                    cmd.Parameters.AddRange(requestItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()

                    ' MaxRows is nullable. When it is unset the comparison yields Nothing and no
                    ' cap applies. Example: MaxRows 500 with 620 rows returned keeps the first 500
                    ' and marks the item truncated.
                    If table.Rows.Count > requestItem.MaxRows Then
                        requestItem.IsMaxRows = True
                        table = table.AsEnumerable.Take(requestItem.MaxRows.Value).CopyToDataTable
                    End If

                    requestItem.MasterData = table
                    ' Reached only after the fill succeeds, so a failed query is not cached.
                    CacheItemList.Add(requestItem)
                    requestItem.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    requestItem.Finalise(errorMessage, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    requestItem.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                If Not requestItem.Success Then
                    Return requestItem
                End If
            End If

            If requestItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(requestItem)
            End If

            ' The requested code replaces the cached one on the returned copy, so a broad cached
            ' entry comes back labelled and filtered for this request.
            Return requestItem.ApplyLinq(CompositeFailureCode)
        Finally
            ' Hides the hourglass on every exit, including cache hits where it was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace

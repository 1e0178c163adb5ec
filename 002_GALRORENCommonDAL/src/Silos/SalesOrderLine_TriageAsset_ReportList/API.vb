' Serves the sales-order-line triage-asset report from an in-memory cache of CacheItem objects
' matched on the optional SalesOrderID. The stored procedure runs only when no live cached item
' matches. Get drops expired items, then scans the survivors latest-expiry-first for a match.
' Otherwise it fills a new item from the database, caps its rows at the configured maximum and
' adds it to the cache. The APSV hourglass callbacks bracket the whole call, and the hide callback
' runs from the outer Finally on every return path.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_TriageAsset_ReportList
    Public Class API

#Region " Variables "
        ''' <summary>
        ''' Taken from the constructor and used on each connection open in Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Properties"
        ''' <summary>
        ''' Shared by all Get calls on this instance. BlockingCollection lets several threads take
        ''' and add items concurrently.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_TriageAsset_ReportList"
#End Region

#Region " Constructors "
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Cache Exists "
        ''' <summary>
        ''' Default indexer, so api(id) is True only when exactly one cached item has that id. Two
        ''' items with the same id give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

#Region " Get "
        Public Function [Get](
            Optional ByVal SalesOrderID As Integer? = Nothing) _
                    As CacheItem

            '2) Find the first non expiring item
            Dim Result As New CacheItem(SalesOrderID)
            With Result
                .ProcName = "usp_GetSalesOrderLine_TriageAsset_ReportList"
                .RootName = "SalesOrderLine_TriageAsset_ReportList"
                .RootDisplayName = "SalesOrderLine_TriageAsset_ReportList"
            End With

            ' Stays Nothing and is passed unchanged to every Finalise call.
            Dim result_occurrences As String = Nothing

            ' Update APSV LastActivityDateTime.
            APSV.LastActivityDateTime = Date.Now

            Try

                '1) Remove any expired items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs as many times as the count taken at its start. Each pass takes
                    ' one item and puts it back only if its expiry is still in the future. With
                    ' the default first-in first-out ordering, each item is visited once. For
                    ' example, three items with one expired leave two.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'First, we order the cacheitems by CacheExpiryDateTime, then try to find any ReportCriteria (optionally also with MaxRows matching that match. If found, use it.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime) 'This allows a record with IsMaxRows = False to be returned, even if a record with IsMaxRows = True was added earlier
                    ' Both branches apply the same ExactMatch on SalesOrderID, so IsMaxRows does
                    ' not change which item matches. The descending order alone decides which one
                    ' wins.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            Result = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            Result = item
                            Exit For
                        End If
                    End If
                Next

                'Now we have a result (which might be a blank CacheItem), fill if required...
                If Result.MasterData Is Nothing Then
                    ' A MasterData of Nothing marks a fresh item, because cached items are only
                    ' added after MasterData has been set.
                    Result.CacheItemID = Date.Now.Ticks
                    Result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TriageAsset_ReportList)
                    Result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TriageAsset_ReportList)
                    Result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_TriageAsset_ReportList)

                    Dim Connection As New Connection
                    Dim oSQLCommand As SqlClient.SqlCommand
                    Dim oSQLDataAdapter As New SqlClient.SqlDataAdapter
                    Dim oDataTable As New DataTable
                    Dim StartTicks As Long = Date.Now.Ticks
                    Dim RowCount As Integer
                    ' SQLParameters is read again when the command is built. A fresh list avoids
                    ' adding the same SqlParameter objects to two collections.
                    Result.Parameters = Result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' On failure, the connection's error text is thrown and handled by the
                        ' general Catch below.
                        If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Connection.ConnectionError)
                        End If

                        oSQLCommand = New SqlClient.SqlCommand
                        With oSQLCommand
                            .Connection = Connection.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = Result.QueryTimeout
                            .CommandText = Result.ProcName
                        End With
                        oSQLCommand.Parameters.AddRange(Result.SQLParameters.ToArray)
                        oSQLDataAdapter.SelectCommand = oSQLCommand
                        ' Suspends notifications and index upkeep while the adapter fills the
                        ' table.
                        oDataTable.BeginLoadData()
                        oSQLDataAdapter.Fill(oDataTable)
                        oDataTable.EndLoadData()
                        RowCount = oDataTable.Rows.Count
                        ' For example, with MaxRows 500, 620 rows set IsMaxRows and keep the first
                        ' 500, while exactly 500 rows are kept as they are.
                        If RowCount > Result.MaxRows Then
                            Result.IsMaxRows = True
                            oDataTable = (From row In oDataTable.AsEnumerable Take Result.MaxRows).CopyToDataTable
                        End If
                        Result.MasterData = oDataTable

                        ' Only a successful fill reaches this line, so failed results are never
                        ' cached.
                        CacheItemList.Add(Result)
                        Result.Finalise(result_occurrences, StartTicks, Nothing, Nothing, Nothing, False)

                    Catch sql_ex As SqlClient.SqlException

                        ' A SqlException and other exceptions go to different Finalise arguments.
                        ' Result.Success is checked after the Try.
                        Result.Finalise(result_occurrences, StartTicks, Nothing, Nothing, sql_ex, False)

                    Catch ex As Exception

                        Result.Finalise(result_occurrences, StartTicks, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs even after a failure, so the connection and adapter are released on
                        ' every path.
                        If Connection IsNot Nothing Then
                            Connection.CloseConn()
                        End If
                        Connection.Dispose()
                        oSQLDataAdapter.Dispose()

                    End Try

                    ' A failed result is returned without the max-rows callback. The outer Finally
                    ' still hides the hourglass.
                    If Not Result.Success Then
                        '...Return the result anyway
                        Return Result
                    End If
                End If

                ' Fires for cached and fresh items alike, so a capped cached result raises the
                ' callback on every matching Get.
                If Result.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(Result)
                End If

                Return Result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

    End Class
End Namespace

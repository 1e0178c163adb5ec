' Returns stocktake list rows from usp_GetStocktake_List and keeps each query result as a
' CacheItem in CacheItemList, keyed by its filter values. Get first removes expired items, then
' scans the live ones in descending expiry order for one that can answer the request. On a miss it
' queries the database, trims the result to MaxRows, stores the item, and finally narrows the rows
' through ApplyLinq. Whether an item can be reused depends on IsMaxRows. A truncated item needs
' every filter to match exactly. A complete item may have broader filters (Nothing), but its dates
' must still match.
Imports GALROREN.Common.DAL.Framework
Imports System.IO.Compression
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.Stocktake_List
    Public Class API

#Region "Public API Members"

        Public Function [Get](
            Optional LocationID As Integer? = Nothing,
            Optional StocktakeRef As String = Nothing,
            Optional StocktakeTypeID As Integer? = Nothing,
            Optional DateFrom As Date? = Nothing,
            Optional DateTo As Date? = Nothing,
            Optional ConsignmentClientID As Integer? = Nothing,
            Optional StocktakeStatusID As Integer? = Nothing) As CacheItem

            ' qci starts out holding the requested filters. A cache hit replaces it. An empty
            ' MasterData afterwards means nothing matched.
            Dim qci As New CacheItem(LocationID, StocktakeRef, StocktakeTypeID, DateFrom, DateTo, ConsignmentClientID, StocktakeStatusID) With {
                .ProcName = "usp_GetStocktake_List",
                .RootName = "Stocktake_List",
                .RootDisplayName = "Stocktake_List"
            }
            Dim errmsg As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try


                'Expire any visible cacheItems that are out of date.
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs Count times, using the count taken at the start. Each TryTake
                    ' removes one item, and only unexpired items are added back. The default
                    ' BlockingCollection is FIFO, so re-added items go to the back and each
                    ' original item is checked once.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Look for a matching cacheItem that has not expired.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    'You MUST check ismaxrows is the same is the previous code, otherwise, when it changes from false to true, the filters will be incorrectly applied to ALL the old data.
                    If item.IsMaxRows Then
                        'This NEW item will have already returned everything maxrows, so most be properly filtered in the sproc.
                        If Not ExactMatch(item.LocationID, LocationID) OrElse
                            Not ExactMatch(item.StocktakeRef, StocktakeRef) OrElse
                            Not ExactMatch(item.StocktakeTypeID, StocktakeTypeID) OrElse
                            Not ExactMatch(item.DateFrom, DateFrom) OrElse
                            Not ExactMatch(item.DateTo, DateTo) OrElse
                            Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse
                            Not ExactMatch(item.StocktakeStatusID, StocktakeStatusID) Then
                            ' A truncated item holds only the first MaxRows rows that the
                            ' procedure returned for its own filters. Any difference in filters,
                            ' Nothing included, could yield missing rows, so the item is skipped.
                            Continue For
                        End If
                        qci = item
                        Exit For

                    Else
                        'The item was not truncated therefore has all possible rows. We need to filter the cached recordset here.
                        If (item.LocationID Is Nothing OrElse ExactMatch(item.LocationID, LocationID)) AndAlso
                           (item.StocktakeRef Is Nothing OrElse ExactMatch(item.StocktakeRef, StocktakeRef)) AndAlso
                              (item.StocktakeTypeID Is Nothing OrElse ExactMatch(item.StocktakeTypeID, StocktakeTypeID)) AndAlso
                              (ExactMatch(item.DateFrom, DateFrom)) AndAlso
                              (ExactMatch(item.DateTo, DateTo)) AndAlso
                              (item.ConsignmentClientID Is Nothing OrElse ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) AndAlso
                              (item.StocktakeStatusID Is Nothing OrElse ExactMatch(item.StocktakeStatusID, StocktakeStatusID)) Then
                            ' Example: a complete cached item with LocationID Nothing and the same
                            ' dates serves a request for LocationID 5, because it holds every
                            ' location and ApplyLinq later keeps only location 5. Dates always
                            ' need an exact match because ApplyLinq is not given them.
                            qci = item
                            Exit For
                        End If
                    End If

                Next

                ' This is a cache miss, so the item is prepared and loaded from the database.
                If qci.MasterData Is Nothing Then

                    ' The current ticks become the item's ID, which CacheExists looks up.
                    qci.CacheItemID = Date.Now.Ticks
                    qci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktake_List)
                    qci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktake_List)
                    ' If MaxRows is Nothing, the rowCount comparison below yields Nothing, which
                    ' If treats as False, so no truncation happens.
                    qci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktake_List)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks

                    qci.Parameters = qci.SQLParameters()
                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = qci.QueryTimeout,
                            .CommandText = qci.ProcName
                        }
                        cmd.Parameters.AddRange(qci.SQLParameters.ToArray)

                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count

                        ' Example: with MaxRows 500 and 650 rows returned, the item is flagged and
                        ' keeps the first 500. Later requests then need an exact filter match to
                        ' reuse it.
                        If rowCount > qci.MaxRows Then
                            qci.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(qci.MaxRows.Value).CopyToDataTable()
                        End If

                        qci.MasterData = dt

                        ' The item is cached here, after its data is loaded and before Finalise.
                        CacheItemList.Add(qci)

                        qci.Finalise(errmsg, start, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        qci.Finalise(errmsg, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        qci.Finalise(errmsg, start, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed item is returned unfiltered, which skips the max-rows handler and
                    ' ApplyLinq.
                    If Not qci.Success Then Return qci

                End If

                ' This runs for cache hits as well as fresh loads, so the handler is told every
                ' time truncated data is served.
                If qci.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(qci)

                ' Only the non-date filters are applied in memory. Dates were already settled by
                ' the exact match or by the procedure call.
                Return qci.ApplyLinq(LocationID, StocktakeRef, StocktakeTypeID, ConsignmentClientID, StocktakeStatusID)

            Finally
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Internals"
        ''' <summary>Holds connection, server & database details.</summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>Holds in mem and file cache items.</summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)()

        ''' <summary>The unique name of this table considering all DB servers.</summary>
        Friend Property CacheName As String = "Stocktake_List"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Returns True only when exactly one cached item has this ID. No match or
                ' duplicate IDs both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Has no members, so this list defines no process-driven cache expiry of its own.
    ''' </summary>
    Public Class CacheExpiry

    End Class

End Namespace

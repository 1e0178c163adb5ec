' Fetches asset service item rows for a sales order line through a stored procedure and keeps the
' results in an in-memory cache owned by each API instance. Get first drops expired entries. It
' then looks for a cached entry whose SalesOrderLineID passes ExactMatch. Only on a miss does it
' open a connection with the credentials passed to the constructor and run the procedure. New
' results are cut to the configured row limit, cached and reported through Finalise, while APSV
' hooks show and hide the busy indicator and handle truncated results.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_AssetServiceItem

    Public Class API

        ''' <summary>
        ''' Server, database and login used for each connection Get opens; set once by the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cache of fetched results for this instance. Get removes expired entries and adds each
        ''' successful fetch, and BlockingCollection lets Take and Add run from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_AssetServiceItem"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached entry carries this ID. IDs come from
                ' Date.Now.Ticks at fetch time, so two fetches in the same tick would give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function [Get](Optional ByVal SalesOrderLineID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(SalesOrderLineID) With {.ProcName = "usp_GetSalesOrderLine_AssetServiceItem",
                                                         .RootName = "SalesOrderLine_AssetServiceItem",
                                                         .RootDisplayName = "SalesOrderLine_AssetServiceItem"}
            Dim lastException As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'clear expired items from cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim cachedItem As CacheItem = Nothing
                    If CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cachedItem)
                Next
                'get matching item from cache
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If Not ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then Continue For
                        result = cachedItem
                        Exit For
                    Else
                        If ExactMatch(cachedItem.SalesOrderLineID, SalesOrderLineID) Then
                            result = cachedItem
                            Exit For
                        End If
                    End If
                Next
                ' A cache hit has replaced result with an entry that already holds MasterData;
                ' otherwise the stored procedure must run.
                If result.MasterData Is Nothing Then
                    'Is not cached, need to execute stored procedure
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row limit are each configured per stored
                    ' procedure in the data layer.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetServiceItem)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetServiceItem)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetServiceItem)
                    Dim conn As New Framework.Connection
                    Dim comm As SqlClient.SqlCommand
                    Dim adaptor As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    ' SQLParameters builds new SqlParameter objects on every read, so the set kept
                    ' on result and the set added to the command are distinct; an SqlParameter can
                    ' belong to only one parameter collection.
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as an exception so the general catch reports it
                        ' with the connection error text.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        comm = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        comm.Parameters.AddRange(result.SQLParameters.ToArray)
                        adaptor.SelectCommand = comm
                        dt.BeginLoadData()
                        adaptor.Fill(dt)
                        dt.EndLoadData()
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept. With MaxRows 0 and any rows,
                        ' CopyToDataTable gets an empty sequence and throws, and the general catch
                        ' reports it.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt
                        'store in cache
                        CacheItemList.Add(result)
                        result.Finalise(lastException, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go to different argument positions of
                        ' Finalise.
                        result.Finalise(lastException, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        result.Finalise(lastException, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adaptor.Dispose()

                    End Try

                    ' An unsuccessful result is returned at once, skipping the max-rows handler.
                    If Not result.Success Then Return result
                End If
                ' Runs for both fresh and cached truncated results, so the caller is told every
                ' time the data is partial.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result
            Finally
                ' Runs on every path, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Property SalesOrderLineID As Integer?

        ''' <summary>
        ''' A fresh list and parameter object are built on each read; a Nothing SalesOrderLineID is
        ''' handed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID)
}
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim params As New List(Of SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal SalesOrderLineID As Integer?)
            Me.SalesOrderLineID = SalesOrderLineID
        End Sub

    End Class

    ''' <summary>
    ''' Column names of the procedure's result rows.
    ''' </summary>
    Public Module Fields

        Public DELIVERYPALLETSTOCKLOCATIONID As String = "DELIVERYPALLETSTOCKLOCATIONID"
        Public ISDISPATCHAPPROVED As String = "ISDISPATCHAPPROVED"
        Public ISPROCESSINGLOCKED As String = "ISPROCESSINGLOCKED"
        Public ISSTOCKLOCATIONREQUIREDAFTERPROCESSING As String = "ISSTOCKLOCATIONREQUIREDAFTERPROCESSING"
        Public ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED As String = "ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED"
        Public NEXTASSETSERVICEITEMID As String = "NEXTASSETSERVICEITEMID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERLINETEXT As String = "SALESORDERLINETEXT"
        Public STOCKLAYERSTOCKLOCATIONID As String = "STOCKLAYERSTOCKLOCATIONID"
        Public DELIVERYPALLETSTOCKLOCATIONNAME As String = "DELIVERYPALLETSTOCKLOCATIONNAME"

    End Module

End Namespace

' Fetches the deployment list from a stored procedure, filtered by an optional scheduler id, and
' keeps each result in an in-memory cache held by the API instance. Get stamps
' APSV.LastActivityDateTime, purges expired cache entries, then reuses a cached item whose
' SchedulerID matches. Only when no match has data does it open a connection, run the procedure,
' cap the rows at MaxRows, cache the item and finalise it. CacheItem carries the scheduler filter
' and builds the single SchedulerID parameter. The APSV hooks bracket the work: the hourglass is
' shown for a query and hidden on every exit, and a max-rows handler runs for truncated results.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.EventLog_DeploymentList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Holds every result fetched by this instance until it expires. An item is added only
        ''' after its Fill has completed, so failed queries are never cached.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_DeploymentList"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this id, so both no match and several
                ' matches give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SchedulerID As Integer? = Nothing) As CacheItem

            ' The new item starts with no MasterData, and that empty value is what later marks a
            ' cache miss.
            Dim cacheItem As New CacheItem(SchedulerID)
            cacheItem.ProcName = "usp_System_GetEventLog_DeploymentList"
            cacheItem.RootName = "EventLog_DeploymentList"
            cacheItem.RootDisplayName = "EventLog_DeploymentList"
            Dim callingMethodName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Remove ALL expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs once for each item counted at the start. Each pass takes one
                    ' item and puts it back only if it has not expired; the default queue backing
                    ' takes from the front and adds at the back. For example, with three items of
                    ' which one has expired, three passes leave the two live ones.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Try to find a non-expired result in cache
                For Each cacheResult In CacheItemList.
                                        OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Both branches accept only a SchedulerID match per GeneralHelpers.ExactMatch,
                    ' so a truncated result is reused just like a full one. The descending expiry
                    ' order makes the latest-expiring match win.
                    If cacheResult.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cacheResult.SchedulerID, SchedulerID) Then Continue For
                        cacheItem = cacheResult
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(cacheResult.SchedulerID, SchedulerID) Then
                            cacheItem = cacheResult
                            Exit For
                        End If
                    End If

                Next

                ' No cache result found
                If cacheItem.MasterData Is Nothing Then

                    ' Tick count at fetch time; CacheExists looks items up by this id.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, the cache lifetime and the row cap are looked up per procedure,
                    ' so each can be tuned without touching this code.
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventLog_DeploymentList)

                    Dim connection As New Connection
                    Dim dbAdapter As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim queryStartTimeTicks As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command below gets its
                    ' own parameter objects. A SqlParameter cannot belong to two command
                    ' collections at once.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception, so it reaches the general
                        ' Catch and Finalise like any other error.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        Dim command As New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        dbAdapter.SelectCommand = command
                        dataTable.BeginLoadData()
                        dbAdapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        ' If MaxRows is Nothing, the comparison yields Nothing and the body is
                        ' skipped, so nothing is cut. With MaxRows 500 and 620 rows returned,
                        ' IsMaxRows becomes True and only the first 500 rows are kept.
                        If dataTable.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = dataTable
                        ' The item is cached before Finalise runs.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlException As SqlException
                        ' SQL errors go to a separate Finalise argument from other exceptions.
                        ' MasterData stays empty and the item is not cached.
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, Nothing, sqlException, False)
                    Catch ex As Exception
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, ex, Nothing, False)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        dbAdapter.Dispose()
                    End Try

                    ' On failure the item returns here, before the max-rows handler runs.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                ' This also fires for truncated items served from cache, so the handler is told on
                ' every such call.
                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing means no scheduler filter. This value is the only input to the procedure and the
        ''' only cache match key.
        ''' </summary>
        Public Property SchedulerID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A fresh list and parameter are created on every read.
                Return New List(Of SqlParameter) From
                {
                    Helpers.ParameterHelper.CreateParameter(
                        "SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A new list that holds freshly built copies of the SQL parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim linqParametersIn As New List(Of SqlParameter)
                linqParametersIn.AddRange(SQLParameters)
                Return linqParametersIn
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(SchedulerID As Integer?)
            Me.SchedulerID = SchedulerID
        End Sub

    End Class

    ''' <summary>
    ''' Field-name strings whose values are the same as their names.
    ''' </summary>
    Public Module Fields
        Public SCHEDULERID As String = "SCHEDULERID"
    End Module

End Namespace

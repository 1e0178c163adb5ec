' Fetches the in-progress event list from a stored procedure for an optional scheduler id, caching
' each result on the API instance. Get records activity time, drops expired entries, and then
' looks for a cached item with a matching SchedulerID. On a miss it queries the database with
' per-procedure timeout, expiry and row cap, trims any excess rows, caches the item and finalises
' it with the outcome. CacheItem supplies the SchedulerID filter and its SqlParameter. Fields
' names three result columns. The APSV callbacks show and hide the hourglass and report truncated
' results.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.EventLog_InProgressList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cache of fetched items for this instance. Only items whose Fill completed are added, so
        ''' failures are never reused.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_InProgressList"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Gives False when no entry or more than one entry carries this id.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional SchedulerID As Integer? = Nothing) As CacheItem

            ' No MasterData yet; the check after the cache search treats that as a miss.
            Dim cacheItem As New CacheItem(SchedulerID)
            cacheItem.ProcName = "usp_System_GetEventLog_InProgressList"
            cacheItem.RootName = "EventLog_InProgressList"
            cacheItem.RootDisplayName = "EventLog_InProgressList"
            Dim callingMethodName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Remove ALL expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    ' The pass count is fixed by the count read at the start. Each pass removes
                    ' one item and re-adds it only if its expiry is still in the future, cycling
                    ' front to back through the default queue. For example, with four items and
                    ' two expired, four passes leave two.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Try to find a non-expired result in cache
                For Each cacheResult In CacheItemList.
                                        OrderByDescending(Function(item) item.ExpiryDateTime)

                    ' Either branch needs a SchedulerID match from GeneralHelpers.ExactMatch, so
                    ' IsMaxRows does not change which item is reused. Sorting by descending expiry
                    ' picks the freshest match first.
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

                    ' Current ticks become the id that CacheExists searches for.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, the expiry minutes and the row cap all come from the data layer
                    ' for this procedure.
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetEventLog_InProgressList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetEventLog_InProgressList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetEventLog_InProgressList)

                    Dim connection As New Connection
                    Dim dbAdapter As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim queryStartTimeTicks As Long = DateTime.Now.Ticks
                    ' Reading SQLParameters again at the AddRange below yields new parameter
                    ' objects, since one SqlParameter cannot sit in two commands' collections.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open raises an exception carrying ConnectionError, so it is
                        ' handled by the general Catch.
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

                        ' With MaxRows Nothing, the comparison yields Nothing and no rows are
                        ' dropped. With MaxRows 100 and 130 rows, IsMaxRows is set and the first
                        ' 100 rows are kept.
                        If dataTable.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = dataTable
                        ' The item joins the cache before Finalise is called.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlException As SqlException
                        ' SQL errors and other exceptions go to different Finalise arguments. On
                        ' either path MasterData stays empty and nothing is cached.
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, Nothing, sqlException, False)
                    Catch ex As Exception
                        cacheItem.Finalise(callingMethodName, queryStartTimeTicks, Nothing, ex, Nothing, False)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        dbAdapter.Dispose()
                    End Try

                    ' A failed item returns early, so the max-rows handler is not run for it.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                ' This also runs for truncated items taken from cache, so callers hear about
                ' truncation on every call.
                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally
                ' This runs on every path out of Get, including cache hits that never showed the
                ' hourglass.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing means no scheduler filter. This is both the procedure's sole argument and the
        ''' cache key.
        ''' </summary>
        Public Property SchedulerID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list with a new parameter is built on each read.
                Return New List(Of SqlParameter) From
                {
                    Helpers.ParameterHelper.CreateParameter(
                        "SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A new list filled with freshly built SQL parameters.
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
    ''' Field-name strings, each valued as its own name.
    ''' </summary>
    Public Module Fields
        Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
        Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
        Public SCHEDULERID As String = "SCHEDULERID"
    End Module

End Namespace

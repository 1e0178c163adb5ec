Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DBScheduleJob

''' <summary>
''' Reads scheduled jobs through usp_System_GetDBScheduleJob.
''' </summary>
Public Class API
    ''' <summary>
    ''' Held for the life of the instance and used only when a cache miss opens a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A thread-safe store of loaded result sets. Expired entries are purged at the start of each
    ''' Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBScheduleJob"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Zero matches and duplicate IDs both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' An uncapped entry fetched with a wider filter (HasEventLog False, or an ID left Nothing) serves a narrower request; ApplyLinq narrows it.
    ''' </summary>
    Public Function [Get](Optional HasEventLog As Boolean = False, Optional JobDefID As Integer? = Nothing, Optional JobID As Integer? = Nothing, Optional SchedulerID As Integer? = Nothing) As CacheItem

        ' Starts as an empty entry carrying the four filters. A cache hit below replaces it.
        Dim retObj As New CacheItem(HasEventLog, JobDefID, JobID, SchedulerID)
        retObj.ProcName = "usp_System_GetDBScheduleJob"
        retObj.RootName = "DBScheduleJob"
        retObj.RootDisplayName = "DBScheduleJob"

        Dim callStack As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Each pass takes one entry and re-adds it only while it is unexpired, so each Get
            ' leaves only live entries.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Newest expiry first, so the latest qualifying load wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A capped entry holds only the first MaxRows rows, so it serves only the
                ' identical request.
                If item.IsMaxRows Then
                    If Not (GeneralHelpers.ExactMatch(item.HasEventLog, HasEventLog) AndAlso
                            GeneralHelpers.ExactMatch(item.JobDefID, JobDefID) AndAlso
                            GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso
                            GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID)) Then Continue For

                    retObj = item
                    Exit For
                End If

                ' A cached False serves either request value, and a cached True serves only True.
                ' For example, cached False with requested True is accepted, while cached True
                ' with requested False is skipped.
                If Not (Not item.HasEventLog OrElse item.HasEventLog = HasEventLog) Then Continue For
                ' A cached Nothing accepts any requested ID without ExactMatch being consulted.
                ' Otherwise the values must pass ExactMatch.
                If Not (item.JobDefID Is Nothing OrElse GeneralHelpers.ExactMatch(item.JobDefID, JobDefID)) Then Continue For
                If Not (item.JobID Is Nothing OrElse GeneralHelpers.ExactMatch(item.JobID, JobID)) Then Continue For
                If Not (item.SchedulerID Is Nothing OrElse GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID)) Then Continue For

                retObj = item
                Exit For
            Next


            ' Nothing matched, so the jobs are loaded and cached.
            If retObj.MasterData Is Nothing Then
                retObj.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap come from per-procedure configuration.
                retObj.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)
                retObj.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)
                retObj.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob)

                Dim conn As New Framework.Connection
                Dim comm As SqlCommand
                Dim adaptor As New SqlDataAdapter
                Dim datatable As New DataTable

                Dim cacheSW As Long = Date.Now.Ticks

                retObj.Parameters = retObj.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    ' OpenConn signals failure by returning False. The exception is caught below
                    ' and recorded through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    comm = New SqlCommand With {.Connection = conn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = retObj.QueryTimeout,
                                                .CommandText = retObj.ProcName}

                    comm.Parameters.AddRange(retObj.SQLParameters.ToArray)

                    adaptor.SelectCommand = comm
                    datatable.BeginLoadData()
                    adaptor.Fill(datatable)
                    datatable.EndLoadData()

                    Dim rowCount As Integer = datatable.Rows.Count
                    ' A Nothing MaxRows makes the comparison Nothing, treated as False, so no cap
                    ' applies. With a cap, only the first MaxRows rows are kept.
                    If rowCount > retObj.MaxRows Then
                        retObj.IsMaxRows = True
                        datatable = datatable.AsEnumerable.Take(retObj.MaxRows.Value).CopyToDataTable
                    End If

                    retObj.MasterData = datatable

                    ' Only successful loads are cached.
                    CacheItemList.Add(retObj)
                    retObj.Finalise(callStack, cacheSW)
                Catch sqlex As SqlException
                    retObj.Finalise(callStack, cacheSW, , , sqlex)
                Catch ex As Exception
                    retObj.Finalise(callStack, cacheSW, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adaptor.Dispose()
                End Try
                ' A failed load returns early, skipping the max-rows handler and ApplyLinq.
                If Not retObj.Success Then Return retObj
            End If

            If retObj.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(retObj)

            ' All four filters are applied here, because a wider cached entry may have been
            ' chosen.
            Return retObj.ApplyLinq(HasEventLog, JobDefID, JobID, SchedulerID)

        Finally
            ' Runs on every exit, including cache hits.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace

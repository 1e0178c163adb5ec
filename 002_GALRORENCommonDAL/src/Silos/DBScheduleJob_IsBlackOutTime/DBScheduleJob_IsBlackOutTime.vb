' Answers whether a schedule job is in a blackout time and caches the results per JobID. Get first
' drops expired entries from CacheItemList, then looks for a cached item whose JobID matches. Only
' on a miss does it run the stored procedure, cap the rows at MaxRows, store the new item in the
' cache and finalise it. CacheItem holds the JobID, which serves as both the cache key and the
' procedure's only parameter, and Fields names the result columns ISBLACKOUTTIME and JOBID.
Imports GALROREN.Common.DAL.Silos.DBScheduleJob_IsBlackOutTime
Imports GALROREN.Common.Domain.Constants
Imports GALROREN.Common.Helpers
Imports Microsoft.Data
Namespace Silos.DBScheduleJob_IsBlackOutTime

    Public Class API
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBScheduleJob_IsBlackOutTime"

        ''' <summary>
        ''' True only when exactly one cached item carries this id; Get assigns the id from the tick
        ''' count on each database load.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem
            ' Starts as an uncached item for this JobID; a cache hit below replaces it.
            Dim _result As CacheItem = New CacheItem(JobID)
            _result.ProcName = "usp_System_GetDBScheduleJob_IsBlackOutTime"
            _result.RootName = "DBScheduleJob_IsBlackOutTime"
            _result.RootDisplayName = "DBScheduleJob_IsBlackOutTime"
            Dim _procError As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                ' Expire cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                ' Try cache for possible matches
                For Each item In (From cacheEntry As CacheItem In CacheItemList Order By cacheEntry.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            _result = item
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                            _result = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                Next
                ' MasterData still being Nothing means there was no cache hit, so the data must
                ' come from the database.
                If _result.MasterData Is Nothing Then
                    ' The tick count gives each load a distinct id for CacheExists to find.
                    _result.CacheItemID = DateTime.Now.Ticks
                    _result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_IsBlackOutTime)
                    _result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_IsBlackOutTime)
                    _result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduleJob_IsBlackOutTime)
                    Dim DBAccess As New Framework.Connection
                    Dim _DBProcCmd As SqlClient.SqlCommand
                    Dim _dba As New SqlClient.SqlDataAdapter
                    Dim _dt As New DataTable
                    Dim _startTicks = DateTime.Now.Ticks
                    _result.Parameters = _result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not DBAccess.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(DBAccess.ConnectionError)
                        End If
                        _DBProcCmd = New SqlClient.SqlCommand With {.Connection = DBAccess.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _result.QueryTimeout, .CommandText = _result.ProcName}
                        _DBProcCmd.Parameters.AddRange(_result.SQLParameters.ToArray)
                        _dba.SelectCommand = _DBProcCmd
                        _dt.BeginLoadData()
                        _dba.Fill(_dt)
                        _dt.EndLoadData()
                        Dim _actualRecordCount = _dt.Rows.Count
                        ' With 120 rows and MaxRows 100, IsMaxRows becomes True and only the first
                        ' 100 rows are kept. If MaxRows is Nothing the comparison yields Nothing,
                        ' which If treats as False, so no cap is applied.
                        If _actualRecordCount > _result.MaxRows Then
                            _result.IsMaxRows = True
                            _dt = _dt.AsEnumerable().Take(_result.MaxRows.Value).CopyToDataTable
                        End If
                        _result.MasterData = _dt
                        ' Only a successful fill reaches this line, so failed loads are never
                        ' cached.
                        CacheItemList.Add(_result)
                        _result.Finalise(_procError, _startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        _result.Finalise(_procError, _startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        _result.Finalise(_procError, _startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If DBAccess IsNot Nothing Then DBAccess.CloseConn()
                        DBAccess.Dispose()
                        _dba.Dispose()
                    End Try
                    ' A failed load returns here, before the max-rows callback.
                    If Not _result.Success Then Return _result
                End If
                ' Fires for capped results whether they come from the cache or from a fresh load.
                If _result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(_result)
                Return _result
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ' Table Columns
        Public Property JobID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID)
                }
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _params As New List(Of SqlClient.SqlParameter)
                _params.AddRange(SQLParameters)
                Return _params
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(ByVal JobID As Integer?)
            Me.JobID = JobID
        End Sub

    End Class

    Public Module Fields
        Public ISBLACKOUTTIME As String = "ISBLACKOUTTIME"
        Public JOBID As String = "JOBID"
    End Module

End Namespace

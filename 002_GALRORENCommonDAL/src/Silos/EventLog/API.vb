' Reads and writes event log rows through stored procedures, and keeps read results in an
' in-memory cache held by each API instance. Get first drops expired cache items. It then looks
' for a cached item whose EventLogID matches, latest expiry first. Only on a miss does it run the
' read procedure, cut the rows down to the configured limit and add the item to the cache. Save
' sends every field to the save procedure, reads the ID back through an input-output parameter,
' and empties the scheduled-job cache whether or not the save worked. Both methods report their
' outcome through Finalise on the returned object and wrap their work in the optional hourglass
' callbacks.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.EventLog
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' A thread-safe store of loaded results; with its default queue backing, an item that is taken
    ''' and re-added goes to the back, and the expiry pass in Get relies on that.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EventLog"


    ''' <summary>
    ''' True only when exactly one cached item has this ID; a duplicate ID makes this return False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                            Where (item.CacheItemID = id)).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Gets a new or from cache EventLog object populated with data.
    ''' </summary>
    Public Function [Get](Optional EventLogID As Integer? = Nothing) As CacheItem

        ' Starts as an unloaded entry and is replaced by the cached item on a hit; a MasterData of
        ' Nothing is what later tells Get that the database must be read.
        Dim cacheEntry As New CacheItem(EventLogID) With {.ProcName = "usp_System_GetEventLog", .RootName = "EventLog", .RootDisplayName = "EventLog"}
        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            'Expire any cache (in time or records) for this type of cache.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'Try get the cache based on the parameters, priortising newer items.
            For Each item As CacheItem In (From cached In CacheItemList
                                            Order By cached.ExpiryDateTime Descending
                                           )
                ' A truncated entry and a full entry are each reused only when their EventLogID
                ' equals the requested one.
                If item.IsMaxRows Then
                    'Compare with ExactMatch() for null-compatibility. 
                    If Not GeneralHelpers.ExactMatch(item.EventLogID, EventLogID) Then
                        Continue For
                    Else
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.EventLogID, EventLogID) Then
                        cacheEntry = item
                        Exit For
                    End If
                End If
            Next

            'Load or refresh the cache if necessary.
            If cacheEntry.MasterData Is Nothing Then

                'Initialise cache item.
                cacheEntry.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are looked up for this procedure at load time, so
                ' a change to those settings reaches only entries loaded afterwards.
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_GetEventLog)
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_System_GetEventLog)
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_System_GetEventLog)

                'Initialise working variables.
                Dim cnQuery As New Framework.Connection
                Dim cmdQuery As SqlCommand
                Dim daQuery As New SqlDataAdapter
                Dim tblQuery As New DataTable
                Dim queryTime As Long = Date.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so this recorded
                ' list stays apart from the one attached to the command below; a SqlParameter
                ' cannot sit in two command collections at once.
                cacheEntry.Parameters = cacheEntry.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    'Get and open a database connection.
                    If Not cnQuery.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes an exception, so it is finalised through the
                        ' general error branch with the connection's error text.
                        Throw New Exception(cnQuery.ConnectionError)
                    End If

                    'Initialise a command object based on the proc name and connection.
                    cmdQuery = New SqlCommand With {.Connection = cnQuery.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}

                    'Add parameters to the command object.
                    cmdQuery.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    daQuery.SelectCommand = cmdQuery

                    'Add the data to a DataTable.
                    tblQuery.BeginLoadData()
                    ' Between BeginLoadData and EndLoadData the table suspends constraint checks
                    ' and index upkeep while Fill runs; EndLoadData restores them and can throw if
                    ' the rows break a constraint.
                    daQuery.Fill(tblQuery)
                    tblQuery.EndLoadData()

                    'Truncate data if required.
                    Dim rowCount = tblQuery.Rows.Count
                    ' A MaxRows of Nothing makes this comparison Nothing, which If treats as
                    ' False, so no limit applies; with 1200 rows and a MaxRows of 1000, IsMaxRows
                    ' becomes True and only the first 1000 rows are kept.
                    If rowCount > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        tblQuery = (From row In tblQuery Take cacheEntry.MaxRows.Value).CopyToDataTable
                    End If

                    'Add data to the cache item.
                    cacheEntry.MasterData = tblQuery

                    'Add the cache item to the cache.
                    CacheItemList.Add(cacheEntry)

                    'Log success.
                    cacheEntry.Finalise(errorMessage, queryTime)

                Catch ex As SqlException
                    'Handle SQL Error.
                    cacheEntry.Finalise(errorMessage, queryTime, sqlException:=ex)
                Catch ex As Exception
                    'Handle .NET Error.
                    cacheEntry.Finalise(errorMessage, queryTime, exception:=ex)
                Finally
                    'Clean up
                    If cnQuery IsNot Nothing Then
                        ' Runs after success or failure, so the connection is closed even when
                        ' Fill threw.
                        cnQuery.CloseConn()
                    End If
                    'Release the connection obj
                    cnQuery.Dispose()
                    daQuery.Dispose()
                End Try

                ' An exception before the cache Add above leaves the entry out of the cache, so
                ' the next call queries the database again, and the max-rows callback below is
                ' skipped.
                If Not cacheEntry.Success Then
                    Return cacheEntry
                End If
            End If

            'Return the requested data.
            If cacheEntry.IsMaxRows Then
                ' Runs for cache hits as well as fresh loads, so the handler hears about
                ' truncation every time a truncated entry is returned.
                APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            Return cacheEntry

        Finally
            ' Hide runs on every exit, including cache hits where Show was never invoked, so the
            ' callbacks must cope with a hide that has no matching show.
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function


    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue holds the ID the procedure writes back into the
    ''' EventLogID parameter; the inner catches pass errors to Finalise on the result and do not
    ''' rethrow them.
    ''' </summary>
    Public Function Save(
        ByVal EventLogID As Integer?,
        ByVal EventName As String,
        ByVal JobID As Integer?,
        ByVal ScheduleDateTime As Date?,
        ByVal ScheduleID As Integer?,
        ByVal SchedulerID As Integer?,
        ByVal UserName As String,
        ByVal EventTypeID As Integer?) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            'Add parameters to the collection for stored procedure invocation.
            params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID))
            params.Add(ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, EventName))
            params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            params.Add(ParameterHelper.CreateParameter("ScheduleDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduleDateTime))
            params.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
            params.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))
            params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
            params.Add(ParameterHelper.CreateParameter("EventTypeID", SqlDbType.Int, ParameterDirection.Input, EventTypeID))
            ' The result holds the same parameter objects that are later attached to the command,
            ' so after execution its Parameters show the values written back, the returned ID
            ' among them.
            Dim dalResult As New ProcResult With {.ProcName = "usp_System_SaveEventLog", .RootName = "EventLog", .Parameters = params, .ProcType = Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()

            'Declare a Connection object.
            Dim cnQuery As New Framework.Connection
            Dim cmdQuery As SqlCommand
            Dim queryTime As Long = Date.Now.Ticks

            Try

                'Get and open a database connection.
                If Not cnQuery.OpenConn(
                    _appDbCredentials.Server,
                    _appDbCredentials.Database,
                    _appDbCredentials.UserName,
                    _appDbCredentials.Password) Then

                    Throw New Exception(cnQuery.ConnectionError)

                End If

                'Initialise a command object based on the proc name and connection.
                cmdQuery = New SqlCommand With {.Connection = cnQuery.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_SaveEventLog), .CommandText = dalResult.ProcName}

                'Add parameters to the command object.
                cmdQuery.Parameters.AddRange(params.ToArray)

                'Execute the query.
                cmdQuery.ExecuteNonQuery()

                'Retrieve the ID as passed back by the proc.
                If cmdQuery.Parameters("@EventLogID").Value Is DBNull.Value Then
                    ' EventLogID was added as InputOutput so the procedure can write the ID back;
                    ' a DBNull there counts as a failure and goes through the general error
                    ' branch.
                    Throw New Exception("No value was returned for EventLogID")
                Else
                    ' DirectCast to Integer? works because the boxed Int32 from an Int parameter
                    ' unboxes to a nullable integer.
                    dalResult.ReturnValue = DirectCast(cmdQuery.Parameters("@EventLogID").Value, Integer?)
                End If

                'Log success.
                dalResult.Finalise(errorMessage, queryTime)

            Catch ex As SqlException
                'Handle SQL Error.
                dalResult.Finalise(errorMessage, queryTime, sqlException:=ex)
            Catch ex As Exception
                'Handle .NET Error.
                dalResult.Finalise(errorMessage, queryTime, exception:=ex)
            Finally
                ' Runs whether the save worked or failed, so the scheduled-job cache is emptied
                ' even after an error.
                CacheExpiry.ExpireSaveRelatedCache()
                'Tidy up
                If cnQuery IsNot Nothing Then
                    cnQuery.CloseConn()
                End If
                'Release the connection obj
                cnQuery.Dispose()
            End Try

            Return dalResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class

''' <summary>
''' Holds what a save does to other caches: it reaches through the data layer and empties the
''' scheduled-job API's cache list.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        'Target any cache that might be used to get data.
        APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub

End Class

''' <summary>
''' A cached read result keyed by EventLogID; Get matches on that property, and the loaded data and
''' procedure settings come from the base class.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property EventLogID As Integer?

    ''' <summary>
    ''' Builds new parameter objects on every read, so each command gets its own set; here the ID is
    ''' input-only, unlike in Save.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding a freshly built SQLParameters set, so a caller can add to it
    ''' without changing later reads.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Sub New()
        MyBase.New
    End Sub

    Sub New(ByVal EventLogID As Integer?)
        Me.EventLogID = EventLogID
    End Sub
End Class

''' <summary>
''' Column-name keys for event log data; each field holds its own name in upper case.
''' </summary>
Public Module Fields

    Public EVENTDATE As String = "EVENTDATE"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTNAME As String = "EVENTNAME"
    Public EVENTSECONDS As String = "EVENTSECONDS"
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public ISSCHEDULED As String = "ISSCHEDULED"
    Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
    Public JOBID As String = "JOBID"
    Public NOTES As String = "NOTES"
    Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public USERNAME As String = "USERNAME"
    Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
    Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
    Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"

End Module

End Namespace

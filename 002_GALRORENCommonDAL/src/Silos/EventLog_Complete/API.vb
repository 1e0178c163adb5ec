' Marks a started event log entry as complete by running the completion procedure with its status,
' critical-error flag, notes and email-failure flag, and returns the outcome as a ProcResult.
' While the procedure runs, Proc_InfoMessage gathers server info messages into a StringBuilder
' made fresh for each call. That text is attached to the result as Information even when the call
' fails. After every run, successful or not, the scheduled-job cache is emptied.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Text

Namespace Silos.EventLog_Complete
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each Execute, filled by the InfoMessage handler, and handed to the
    ''' result in the Finally block.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EventLog_Complete"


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
    ''' Complete an object that has been started.
    ''' </summary>
    Public Function Execute(
        Optional EventLogID As Integer? = Nothing,
        Optional EventStatusID As Integer? = Nothing,
        Optional IsCriticalError As Boolean = Nothing,
        Optional Notes As String = Nothing,
        Optional HasNotificationEmailFailure As Boolean = Nothing) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            'Add parameters to the collection for stored procedure invocation.
            params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
            params.Add(ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
            ' IsCriticalError and HasNotificationEmailFailure are plain Booleans, whose default of
            ' Nothing means False, so leaving them out sends False, unlike the nullable arguments
            ' that can stay Nothing.
            params.Add(ParameterHelper.CreateParameter("IsCriticalError", SqlDbType.Bit, ParameterDirection.Input, IsCriticalError))
            params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            params.Add(ParameterHelper.CreateParameter("HasNotificationEmailFailure", SqlDbType.Bit, ParameterDirection.Input, HasNotificationEmailFailure))
            Dim dalResult As New ProcResult With {.ProcName = "usp_System_ProcessEventLog_Complete", .RootName = "EventLog_Complete", .Parameters = params, .ProcType = Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            'Declare a Connection object.
            Dim cnQuery As New Framework.Connection
            Dim cmdQuery As New SqlCommand
            Dim queryTime As Long = Date.Now.Ticks

            _infoMessage = New StringBuilder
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
                cmdQuery.Connection = cnQuery.Conn
                cmdQuery.CommandType = CommandType.StoredProcedure
                cmdQuery.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_System_ProcessEventLog_Complete)
                cmdQuery.CommandText = dalResult.ProcName

                'Add parameters to the command object.
                cmdQuery.Parameters.AddRange(params.ToArray)

                ' The handler is attached after the connection is assigned and before execution,
                ' so every message the procedure prints reaches _infoMessage.
                AddHandler cmdQuery.Connection.InfoMessage, AddressOf Proc_InfoMessage

                'Execute the query.
                cmdQuery.ExecuteNonQuery()

                'Log success.
                dalResult.Finalise(errorMessage, queryTime)

            Catch ex As SqlException
                'Handle SQL Error.
                dalResult.Finalise(errorMessage, queryTime, sqlException:=ex)
            Catch ex As Exception
                'Handle .NET Error.
                dalResult.Finalise(errorMessage, queryTime, exception:=ex)
            Finally
                ' Set in Finally so that messages printed before a failure still reach the caller
                ' with the error.
                dalResult.Information = _infoMessage
                ' If the open failed, Connection was never assigned and is still Nothing, so the
                ' removal is skipped; otherwise removing it detaches this instance from the
                ' connection.
                If cmdQuery.Connection IsNot Nothing Then
                    RemoveHandler cmdQuery.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on success and failure alike, so the scheduled-job cache is emptied even
                ' when completion failed.
                CacheExpiry.ExpireProcessRelatedCache()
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

#Region "The _infoMessage object needs to be shared with the root object"
    ''' <summary>
    ''' Appends each server message on its own line; the builder always exists here, because Execute
    ''' creates it before opening the connection.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class

''' <summary>
''' Empties the scheduled-job API's cache list after the completion procedure has run.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        'Target any cache that have been affected as part of the processing.
        APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub

End Class

End Namespace

' Runs the stored procedure that resets a scheduled database job, optionally for one JobID, and
' returns a ProcResult describing the outcome. Execute builds the parameter and the ProcResult,
' opens a connection with the constructor's credentials and executes the procedure. While it runs,
' Proc_InfoMessage gathers server info messages into _infoMessage. Every path through the inner
' Try finalises the result, attaches the gathered messages, clears the DBScheduleJob cache through
' CacheExpiry and closes the connection.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBScheduleJob_Reset
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Rebuilt at the start of each Execute call and appended to by Proc_InfoMessage while the
    ''' procedure runs.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "DBScheduleJob_Reset"

    <Runtime.CompilerServices.IndexerName("CacheExists")>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this ID; no match and duplicates both
            ' give False.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional JobID As Integer? = Nothing) As Framework.ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim proc As Framework.ProcResult
        Dim message As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try

            ' SP PARAMS
            ' (@JobID int = null)

            parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

            proc = New Framework.ProcResult With {.ProcName = "usp_System_ProcessDBScheduleJob_Reset",
                                                  .RootName = "DBScheduleJob_Reset",
                                                  .Parameters = parameters,
                                                  .ProcType = Constants.Enums.ProcType.PROCESS}

            ' Show and hide are optional callbacks; with none assigned the ?. calls do nothing, so
            ' the data layer also runs without a UI.
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim sqlConnection As New Framework.Connection
            Dim sqlCommand As New SqlClient.SqlCommand
            Dim processStopWatchStart As Long = Date.Now.Ticks

            _infoMessage = New System.Text.StringBuilder
            Try

                If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(sqlConnection.ConnectionError)
                End If

                sqlCommand.Connection = sqlConnection.Conn

                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBScheduleJob_Reset)
                sqlCommand.CommandText = proc.ProcName

                ' SP PARAMS 1-N
                sqlCommand.Parameters.AddRange(parameters.ToArray)

                ' Attached before ExecuteNonQuery so that PRINT and other informational messages
                ' raised during the call are captured.
                AddHandler sqlCommand.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                sqlCommand.ExecuteNonQuery()

                ' All three outcomes pass the same start ticks; a SqlException goes in the fifth
                ' argument and any other exception in the fourth, so failures come back in the
                ' result rather than as thrown exceptions.
                proc.Finalise(message, processStopWatchStart, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                proc.Finalise(message, processStopWatchStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                proc.Finalise(message, processStopWatchStart, Nothing, ex, Nothing, False)
            Finally

                proc.Information = _infoMessage

                ' Connection is still Nothing if OpenConn failed before it was assigned, and the
                ' handler removal is then skipped.
                If sqlCommand.Connection IsNot Nothing Then
                    RemoveHandler sqlCommand.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                End If

                ' Runs on success and failure alike, so the DBScheduleJob cache is emptied after
                ' every reset attempt.
                CacheExpiry.ExpireProcessRelatedCache()

                If sqlConnection IsNot Nothing Then
                    sqlConnection.CloseConn()
                End If

                sqlConnection.Dispose()

            End Try

            Return proc

        Finally
            ' Also runs if an exception escapes before the inner Try, such as while the parameter
            ' is being built.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

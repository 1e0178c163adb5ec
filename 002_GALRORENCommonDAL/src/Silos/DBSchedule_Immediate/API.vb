' Runs the usp_System_ProcessDBSchedule_Immediate stored procedure for an optional job definition
' ID with optional parameter text, returning a Framework.ProcResult. The result carries success or
' the caught exception, plus any server info messages. Execute wires Proc_InfoMessage to the
' connection for the length of the call. In its Finally it always clears the DBScheduleJob cache
' through CacheExpiry, so later schedule-job reads return to the database.
Imports System.Text
Imports Microsoft.Data.SqlClient
Namespace Silos.DBSchedule_Immediate
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Holds the messages of the current Execute only; it is replaced at the start of each call and
    ''' copied to the result afterwards.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "DBSchedule_Immediate"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Gives True only for exactly one matching item; zero or several matches return False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional JobDefID As Integer? = Nothing,
                                Optional ParameterText As String = Nothing) As Framework.ProcResult
        Dim ParameterList As New List(Of SqlParameter)
        Dim oProcResult As Framework.ProcResult
        Dim CacheItemID As String = Nothing

        'update apsv activitydatetime
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        ' Parameter creation sits outside the inner catches, so an exception there propagates
        ' while the outer Finally still hides the hourglass.
        Try
            ParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobDefID", SqlDbType.Int, ParameterDirection.Input, JobDefID))
            ParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))
            oProcResult = New Framework.ProcResult
            oProcResult.ProcName = "usp_System_ProcessDBSchedule_Immediate"
            oProcResult.RootName = "DBSchedule_Immediate"
            oProcResult.Parameters = ParameterList
            oProcResult.ProcType = Constants.Enums.ProcType.PROCESS

            'pass back "hour glass"
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            Dim oConnection As New Framework.Connection
            Dim oSQLCmd As New SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' OpenConn returns False instead of throwing, so its error text is raised here and
                ' recorded by the general catch below.
                If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConnection.ConnectionError)
                End If
                oSQLCmd.Connection = oConnection.Conn
                oSQLCmd.CommandType = CommandType.StoredProcedure
                oSQLCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBSchedule_Immediate)
                oSQLCmd.CommandText = oProcResult.ProcName
                oSQLCmd.Parameters.AddRange(ParameterList.ToArray)
                ' Informational messages sent by the procedure during ExecuteNonQuery are appended
                ' to _infoMessage through this handler.
                AddHandler oSQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oSQLCmd.ExecuteNonQuery()
                oProcResult.Finalise(CacheItemID, startTime, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                ' The SqlException is kept in its own Finalise argument, apart from other
                ' exceptions, and nothing is rethrown.
                oProcResult.Finalise(CacheItemID, startTime, Nothing, Nothing, sqlEx, False)
            Catch e As Exception
                oProcResult.Finalise(CacheItemID, startTime, Nothing, e, Nothing, False)
            Finally
                oProcResult.Information = _infoMessage
                ' The handler exists only if the connection was assigned, which a failed OpenConn
                ' prevents.
                If oSQLCmd.Connection IsNot Nothing Then
                    RemoveHandler oSQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on every attempt, successful or not, so stale schedule-job data is not
                ' served afterwards.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not oConnection Is Nothing Then
                    oConnection.CloseConn()
                End If
                oConnection.Dispose()
            End Try

            Return oProcResult

        Finally
            'pass back "hour glass"
            Common.Helpers.APSV.HideDALHourGlass?.Invoke

        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

' Runs the usp_System_ProcessDBSchedule_Cancel stored procedure with an optional schedule time and
' schedule ID, and returns a Framework.ProcResult holding the outcome and any server messages.
' Execute builds the parameters and opens a connection from the constructor's credentials. It
' attaches Proc_InfoMessage for the call only. Afterwards it clears the DBScheduleJob cache
' through CacheExpiry, whatever the result.
Imports System.Text
Imports Microsoft.Data.SqlClient
Namespace Silos.DBSchedule_Cancel
Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Recreated at the start of each Execute, filled by Proc_InfoMessage and handed to the result
    ''' in the Finally.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "DBSchedule_Cancel"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; none or duplicates give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ScheduleDateTime As DateTime? = Nothing,
                                Optional ScheduleID As Integer? = Nothing) As Framework.ProcResult
        Dim ParameterList As New List(Of SqlParameter)
        Dim oProcResult As Framework.ProcResult
        Dim CacheItemID As String = Nothing

        'update apsv activitydatetime
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        ' This outer Try has only a Finally, so errors while building the parameters reach the
        ' caller, but the hourglass is still hidden.
        Try
            ParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduleDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduleDateTime))
            ParameterList.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
            oProcResult = New Framework.ProcResult
            oProcResult.ProcName = "usp_System_ProcessDBSchedule_Cancel"
            oProcResult.RootName = "DBSchedule_Cancel"
            oProcResult.Parameters = ParameterList
            oProcResult.ProcType = Constants.Enums.ProcType.PROCESS

            'pass back "hour glass"
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            Dim oConnection As New Framework.Connection
            Dim oSQLCmd As New SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' OpenConn signals failure by returning False, so its message is rethrown to be
                ' recorded on the result by the general catch.
                If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConnection.ConnectionError)
                End If
                oSQLCmd.Connection = oConnection.Conn
                oSQLCmd.CommandType = CommandType.StoredProcedure
                oSQLCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBSchedule_Cancel)
                oSQLCmd.CommandText = oProcResult.ProcName
                oSQLCmd.Parameters.AddRange(ParameterList.ToArray)
                ' PRINT output and low-severity RAISERROR messages from the procedure arrive
                ' through this event.
                AddHandler oSQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oSQLCmd.ExecuteNonQuery()
                oProcResult.Finalise(CacheItemID, startTime, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                ' Database errors are stored on the result rather than thrown, so Execute returns
                ' a ProcResult on failure as well.
                oProcResult.Finalise(CacheItemID, startTime, Nothing, Nothing, sqlEx, False)
            Catch e As Exception
                oProcResult.Finalise(CacheItemID, startTime, Nothing, e, Nothing, False)
            Finally
                oProcResult.Information = _infoMessage
                ' When OpenConn failed, the command never received a connection and no handler was
                ' attached.
                If oSQLCmd.Connection IsNot Nothing Then
                    RemoveHandler oSQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs after success and failure alike, so cached schedule jobs are dropped after
                ' every attempt.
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

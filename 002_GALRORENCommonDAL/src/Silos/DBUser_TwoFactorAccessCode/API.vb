' Runs a stored procedure that processes a two-factor access code for a database user and returns
' the outcome as a ProcResult instead of throwing. Execute builds the three parameters, opens a
' Connection with the credentials given to the constructor, runs the command with a per-procedure
' timeout and reads DBUserID back as the return value. While the command runs, Proc_InfoMessage
' appends server messages to _infoMessage, which each Execute call replaces with a new builder.
' Success and failure both end in spr.Finalise, and cleanup happens in Finally blocks.
Imports System.Collections.Concurrent
Imports System.Text

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework.CacheExpiry

Namespace Silos.DBUser_TwoFactorAccessCode
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorAccessCode"

    ''' <summary>
    ''' Being the default property, it lets callers write instance(id). It is True only when exactly
    ''' one cached item has that ID, so zero matches and duplicate matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
            Optional DBUserID As Integer? = Nothing,
            Optional TwoFactorAccessCode As String = Nothing,
            Optional WebUID As Integer? = Nothing
    ) As ProcResult

        Dim parametersList As New List(Of SqlParameter)
        Dim hashKey As String = Nothing

        ' The activity time is stamped before any work, so a failed call still counts as activity.
        APSV.LastActivityDateTime = Date.Now

        Try
            ' DBUserID is InputOutput so the procedure can write a value back, which is read after
            ' execution.
            parametersList.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
            parametersList.Add(ParameterHelper.CreateParameter("TwoFactorAccessCode", SqlDbType.VarChar, ParameterDirection.Input, TwoFactorAccessCode))
            parametersList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim spr As New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAccessCode",
                .RootName = "DBUser_TwoFactorAccessCode",
                .Parameters = parametersList,
                .ProcType = Enums.ProcType.PROCESS
            }

            ' The null-conditional call skips this when no callback is set; the outer Finally
            ' hides it again even if building the result fails.
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim sqlComm As New SqlCommand
            ' Taken before the connection opens, so the duration passed to Finalise includes
            ' connecting.
            Dim startTicks = DateTime.Now.Ticks

            _infoMessage = New StringBuilder
            Try
                ' A failed open becomes a plain Exception carrying the connection's error text,
                ' which the general Catch turns into a failed ProcResult.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw (New Exception(conn.ConnectionError))
                End If

                sqlComm.Connection = conn.Conn
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAccessCode)
                sqlComm.CommandText = spr.ProcName

                sqlComm.Parameters.AddRange(parametersList.ToArray())

                ' Attached before execution so messages the server sends during the run are
                ' captured.
                AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlComm.ExecuteNonQuery()

                ' A database null becomes Nothing; otherwise, if the procedure sets @DBUserID to
                ' 42, ReturnValue is 42.
                If sqlComm.Parameters("@DBUserID").Value Is DBNull.Value Then
                    spr.ReturnValue = Nothing
                Else
                    spr.ReturnValue = CType(sqlComm.Parameters("@DBUserID").Value, Integer?)
                End If

                spr.Finalise(hashKey, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlException
                ' SqlException goes in its own argument, apart from other exceptions; neither is
                ' rethrown, so the caller sees errors only through spr.
                spr.Finalise(hashKey, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                spr.Finalise(hashKey, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Set in Finally so messages gathered before a failure are still returned.
                spr.Information = _infoMessage

                ' The guard covers a failed open, where the command's connection was never
                ' assigned.
                If sqlComm.Connection IsNot Nothing Then RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Runs whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return spr

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Each message goes on its own line in the builder created by the current Execute call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

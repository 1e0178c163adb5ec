' Runs a stored procedure that processes the authenticator-email-sent flag for one database user
' and returns the outcome as a ProcResult instead of throwing. Execute passes only the user ID,
' opens a Connection with the stored credentials, runs the command with a per-procedure timeout
' and collects server messages through Proc_InfoMessage into _infoMessage. Outside web mode, a
' successful run also saves a web cache expiry entry. Finalise records success or the caught
' exception.
Imports System.Collections.Concurrent
Imports System.Text

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework.CacheExpiry

Namespace Silos.DBUser_TwoFactorAuthenticatorEmailSent
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorAuthenticatorEmailSent"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or duplicates give False.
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
            Optional DBUserID As Integer? = Nothing
    ) As ProcResult

        Dim parametersList As New List(Of SqlParameter)
        Dim hashKey As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            ' Input only, so nothing is read back and the result carries no ReturnValue from this
            ' call.
            parametersList.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

            Dim spr As New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent",
                .RootName = "DBUser_TwoFactorAuthenticatorEmailSent",
                .Parameters = parametersList,
                .ProcType = Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim sqlComm As New SqlCommand
            ' Taken before connecting, so the time given to Finalise includes opening the
            ' connection.
            Dim startTicks = DateTime.Now.Ticks

            _infoMessage = New StringBuilder
            Try
                ' A failed open throws with the connection's error text, caught below and returned
                ' inside spr.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw (New Exception(conn.ConnectionError))
                End If

                sqlComm.Connection = conn.Conn
                sqlComm.CommandType = CommandType.StoredProcedure
                sqlComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorEmailSent)
                sqlComm.CommandText = spr.ProcName

                sqlComm.Parameters.AddRange(parametersList.ToArray())

                ' Attached before execution so server messages during the run land in
                ' _infoMessage.
                AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlComm.ExecuteNonQuery()

                ' Reached only if ExecuteNonQuery did not throw, and only when APSV.IsWeb is
                ' False.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21740)

                spr.Finalise(hashKey, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlException
                ' SqlException and other exceptions go into separate arguments of Finalise and are
                ' not rethrown.
                spr.Finalise(hashKey, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                spr.Finalise(hashKey, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Assigned in Finally so messages gathered before a failure are kept.
                spr.Information = _infoMessage

                If sqlComm.Connection IsNot Nothing Then RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Runs on success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return spr

        Finally
            ' The outer Finally hides the hourglass even if the result could not be built.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
    ''' <summary>
    ''' Appends each server message on its own line to the builder for the current call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

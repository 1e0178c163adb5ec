' Runs the error-log retry stored procedure with no parameters and reports the outcome as a
' ProcResult instead of throwing. Execute opens a connection from the credentials given to the
' constructor. It subscribes to the connection's InfoMessage event so server messages build up in
' _infoMessage, then runs the procedure and passes success or the caught exception to Finalise.
' Whatever happens, the inner Finally copies the collected messages to the result, detaches the
' handler, clears related silo caches through CacheExpiry and closes the connection. The outer Try
' exists so that the hourglass callback is always hidden.
Imports GALROREN.Common.Helpers

Namespace Silos.ErrorLog_Retry
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "ErrorLog_Retry"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this ID; no match or a duplicate ID
            ' gives False.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property
    Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As DAL.Framework.ProcResult
        Dim paramList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim cacheItemID As String = Nothing
        APSV.LastActivityDateTime = Now

        Try
            Execute = New DAL.Framework.ProcResult With {.ProcName = "usp_System_ProcessErrorLog_Retry", .RootName = "ErrorLog_Retry", .Parameters = paramList, .ProcType = Constants.Enums.ProcType.PROCESS}
            APSV.ShowDALHourGlass?.Invoke()
            Dim dalConn As New DAL.Framework.Connection
            Dim dalCmd As New Microsoft.Data.SqlClient.SqlCommand

            Dim dtFrom As Long = Now.Ticks
            _infoMessage = New System.Text.StringBuilder
            Try
                If Not dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dalConn.ConnectionError)

                dalCmd.Connection = dalConn.Conn
                dalCmd.CommandType = CommandType.StoredProcedure
                ' Example: passing 60 gives a 60-second timeout; passing Nothing falls back to the
                ' timeout configured for this procedure.
                dalCmd.CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessErrorLog_Retry))
                dalCmd.CommandText = Execute.ProcName
                dalCmd.Parameters.AddRange(paramList.ToArray)

                AddHandler dalCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                dalCmd.ExecuteNonQuery()
                Execute.Finalise(cacheItemID, dtFrom)

            Catch ex As Microsoft.Data.SqlClient.SqlException
                Execute.Finalise(cacheItemID, dtFrom, sqlException:=ex)
            Catch ex As Exception
                Execute.Finalise(cacheItemID, dtFrom, exception:=ex)
            Finally
                Execute.Information = _infoMessage
                ' Guarded because Connection is still Nothing when OpenConn failed before the
                ' command was given a connection.
                If dalCmd.Connection IsNot Nothing Then RemoveHandler dalCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If dalConn IsNot Nothing Then dalConn.CloseConn()
                dalConn.Dispose()
            End Try

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        ' Raised for each server message on the connection while the procedure runs; each message
        ' becomes one line of the result's Information.
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

' Runs the usp_ProcessClientInvoice_StatementCancelled stored procedure for one client invoice and
' wraps the outcome in a ProcResult. Execute builds the single parameter and opens a Connection
' with the stored credentials. It runs the command, reads the parameter back, and passes success
' or the caught exception to Finalise. While the command runs, server info messages are gathered
' into a StringBuilder through Proc_InfoMessage. Related caches are emptied after every attempt,
' whether the procedure succeeded or failed.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports System.Text
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ClientInvoice_StatementCancelled
Public Class API
    ''' <summary>
    ''' Fixed at construction; each Execute call opens its own connection with these credentials.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced with a fresh builder at the start of each Execute and handed to the result as
    ''' Information, so messages from one call do not carry into the next.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_StatementCancelled"
    ''' <summary>
    ''' True only when exactly one cached item has the id: one match gives True, while zero matches
    ''' or two matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Errors raised inside the inner Try are not rethrown but recorded on the returned ProcResult,
    ''' so callers must inspect the result rather than rely on an exception.
    ''' </summary>
    Public Function Execute(
                   Optional ByVal ClientInvoiceID As Integer? = Nothing) As ProcResult


        ' The invoice id parameter is created as InputOutput so the procedure can write a value
        ' back into it, which is read after execution.
        Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim lshash As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        ' The outer Try exists so the hourglass is hidden in its Finally on every exit path.
        Try
            'Setup parameters
            params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceID))


            'Create the proc configuration and execute
            Dim procDef As New ProcResult() With {
                    .ProcName = "usp_ProcessClientInvoice_StatementCancelled",
                    .RootName = "ClientInvoice_StatementCancelled",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                    }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlCommand


            Dim crcStartTime As Long = Date.Now.Ticks


            _infoMessage = New StringBuilder
            Try
                ' A failed open becomes a plain Exception carrying the connection's error text,
                ' which lands in the general Catch rather than the SqlException one.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure

                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientInvoice_StatementCancelled)
                cmd.CommandText = procDef.ProcName
                cmd.Parameters.AddRange(params.ToArray)


                ' Attached just before execution and detached in Finally, so the builder only
                ' receives messages raised while this command runs.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                ' A NULL output maps to Nothing; otherwise the returned integer, for example 42,
                ' becomes a ReturnValue of 42.
                If cmd.Parameters("@ClientInvoiceID").Value Is DBNull.Value Then
                    procDef.ReturnValue = Nothing
                Else
                    procDef.ReturnValue = DirectCast(cmd.Parameters("@ClientInvoiceID").Value, Integer?)
                End If

                ' Reached only if execution did not throw, and skipped when the web flag is set.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22551)
                procDef.Finalise(lshash, crcStartTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SqlExceptions go in the fifth Finalise argument and other exceptions in the
                ' fourth, keeping database errors distinguishable on the result.
                procDef.Finalise(lshash, crcStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procDef.Finalise(lshash, crcStartTime, Nothing, ex, Nothing, False)
            Finally
                procDef.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs in Finally, so the dependent caches are cleared even when the procedure
                ' failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return procDef
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

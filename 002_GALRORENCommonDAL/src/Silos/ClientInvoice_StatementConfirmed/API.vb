' Runs usp_ProcessClientInvoice_StatementConfirmed for one client invoice and returns a ProcResult
' describing the outcome. Execute passes the invoice id as an input-only parameter and runs the
' procedure without reading any value back. It then reports success or the caught exception
' through Finalise. Info messages from the server are collected in a per-call StringBuilder by
' Proc_InfoMessage, and this namespace's CacheExpiry runs after every attempt.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports System.Text
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ClientInvoice_StatementConfirmed
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_StatementConfirmed"
    ''' <summary>
    ''' Exactly one match is required: a list holding the id twice yields False, the same as an
    ''' absent id.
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
    ''' Failures inside the inner Try come back as a recorded error on the ProcResult instead of an
    ''' exception; ReturnValue is never set by this method.
    ''' </summary>
    Public Function Execute(
                   Optional ByVal ClientInvoiceID As Integer? = Nothing) As ProcResult


        Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim lshash As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        ' The invoice id is sent as an input-only parameter, so no value is read back after
        ' execution.
        Try
            'Setup parameters
            params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))


            'Create the proc configuration and execute
            Dim procDef As New ProcResult() With {
                    .ProcName = "usp_ProcessClientInvoice_StatementConfirmed",
                    .RootName = "ClientInvoice_StatementConfirmed",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                    }

            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim cmd As New SqlCommand


            Dim crcStartTime As Long = Date.Now.Ticks


            _infoMessage = New StringBuilder
            Try
                ' A failed open is raised as a plain Exception with the connection error text and
                ' ends up in the general Catch.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure

                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientInvoice_StatementConfirmed)
                cmd.CommandText = procDef.ProcName
                cmd.Parameters.AddRange(params.ToArray)


                ' Attached just before execution and removed in Finally, so the builder only
                ' receives messages raised while this command runs.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()


                ' Only reached when execution did not throw, and skipped when the web flag is set.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22222)
                procDef.Finalise(lshash, crcStartTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' Database errors are passed as the fifth Finalise argument, and all other
                ' exceptions as the fourth.
                procDef.Finalise(lshash, crcStartTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procDef.Finalise(lshash, crcStartTime, Nothing, ex, Nothing, False)
            Finally
                procDef.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Called in Finally, so cache expiry happens whether the procedure succeeded or
                ' failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return procDef
        Finally
            ' The outer Finally hides the hourglass on every exit path from Execute.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

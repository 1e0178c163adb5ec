' Runs a processing stored procedure for an optional client invoice ID and returns a ProcResult
' instead of data rows. Server info messages raised during the call are collected through a
' connection event handler and attached to the result. The command is executed with
' ExecuteNonQuery, and the outcome is passed to Finalise. The Finally block always stores the
' messages, detaches the handler, clears the related in-memory caches through CacheExpiry and
' closes the connection. This runs whether the call succeeds or fails. A non-web process also
' records a web cache expiry so that web servers drop stale data.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Linq

Namespace Silos.ClientInvoiceNominalBreakdown_Refresh
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Collects server messages for the current Execute call and is recreated at the start of each
    ''' call.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientInvoiceNominalBreakdown_Refresh"

    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ClientInvoiceID As Integer? = Nothing) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim errorText As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            'get parameters
            parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))

            'create holder for proc results
            Dim procResult = New ProcResult With {.ProcName = "usp_ProcessClientInvoiceNominalBreakdown_Refresh", .RootName = "ClientInvoiceNominalBreakdown_Refresh", .Parameters = parameters, .ProcType = ProcType.PROCESS}
            APSV.ShowDALHourGlass?.Invoke()

            Dim db As New Connection
            Dim sqlCMD As New Microsoft.Data.SqlClient.SqlCommand
            Dim executionTime As Int64 = Date.Now.Ticks

            'execute proc
            Try

                ' A new builder is created per run, so messages from an earlier execution are not
                ' carried into this result.
                _infoMessage = New StringBuilder

                If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(db.ConnectionError)
                End If

                'Capture any messages from the stored procedure
                sqlCMD.Connection = db.Conn
                sqlCMD.CommandType = CommandType.StoredProcedure
                ' The timeout comes from per-procedure configuration, not from a fixed value.
                sqlCMD.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoiceNominalBreakdown_Refresh)
                sqlCMD.CommandText = procResult.ProcName
                sqlCMD.Parameters.AddRange(parameters.ToArray)

                ' The handler is attached after the connection is opened and before execution, so
                ' it captures every message the procedure prints.
                AddHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' No rows are read; the caller sees only success or failure and any captured
                ' messages.
                sqlCMD.ExecuteNonQuery()

                'clear cache on web servers
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22293)

                procResult.Finalise(errorText, executionTime)

            Catch sqlEx As SqlException

                procResult.Finalise(errorText, executionTime, , , sqlEx)

            Catch ex As Exception

                procResult.Finalise(errorText, executionTime, , ex)

            Finally

                ' Set even on failure, so messages printed before an error are still returned.
                procResult.Information = _infoMessage

                'remove the handler when finished
                If sqlCMD?.Connection IsNot Nothing Then
                    ' Detaching stops the connection from holding a reference to this instance's
                    ' handler.
                    RemoveHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' In Finally, so dependent caches are cleared even if the procedure failed partway
                ' through.
                CacheExpiry.ExpireProcessRelatedCache()

                If db IsNot Nothing Then db.CloseConn()
                db.Dispose()

            End Try

            Return procResult

        Finally

            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Appends each server message on its own line in the order received.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

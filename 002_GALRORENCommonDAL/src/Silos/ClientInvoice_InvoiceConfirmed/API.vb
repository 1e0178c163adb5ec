' Runs the stored procedure usp_ProcessClientInvoice_InvoiceConfirmed for an optional client
' invoice ID and returns a ProcResult describing the outcome. Execute opens a connection with the
' credentials given to the constructor, collects server info messages through Proc_InfoMessage
' into a shared StringBuilder, and records errors from opening or executing on the result rather
' than throwing them. After each attempt, process-related cache is expired and the hourglass is
' hidden.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ClientInvoice_InvoiceConfirmed
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute call; Proc_InfoMessage appends to whichever builder is
    ''' current.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_InvoiceConfirmed"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the ID, so both no match and duplicate matches
            ' give False.
            Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
        Optional ClientInvoiceID? As Integer = Nothing) As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim argsDisplay As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try
            params.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))

            Dim procResult As New ProcResult() With {
                .ProcName = "usp_ProcessClientInvoice_InvoiceConfirmed",
                .RootName = "ClientInvoice_InvoiceConfirmed",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Using conn As New Connection
                Dim cmdProc As New SqlClient.SqlCommand
                Dim dtStarted = Date.Now.Ticks
                _infoMessage = New System.Text.StringBuilder
                Try
                    If conn.OpenConn(
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                    cmdProc.Connection = conn.Conn
                    cmdProc.CommandType = CommandType.StoredProcedure
                    cmdProc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(22245)

                    cmdProc.CommandText = procResult.ProcName
                    cmdProc.Parameters.AddRange(params.ToArray())

                    ' Attached before execution so messages raised while the procedure runs are
                    ' captured; the Finally block detaches it so later calls do not stack
                    ' handlers.
                    AddHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmdProc.ExecuteNonQuery()

                    ' Reached only after a successful execution, and the expiry record is saved
                    ' only outside web mode.
                    If (APSV.IsWeb = False) Then APSV.DataLayer.DBWebCacheExpiry.Save(22245)

                    Call procResult.Finalise(argsDisplay, dtStarted, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors and other exceptions go to different Finalise arguments, so the
                    ' result can tell them apart.
                    Call procResult.Finalise(argsDisplay, dtStarted, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Call procResult.Finalise(argsDisplay, dtStarted, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so collected messages are kept even when execution failed.
                    procResult.Information = _infoMessage
                    If (cmdProc.Connection IsNot Nothing) Then RemoveHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    Call CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                End Try
            End Using

            Return procResult

        Finally
            ' This outer Finally hides the hourglass even if building the parameter throws before
            ' the inner Try is reached.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

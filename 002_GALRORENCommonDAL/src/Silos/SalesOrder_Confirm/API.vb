' Runs the usp_ProcessSalesOrder_Confirm stored procedure for one sales order and returns a
' ProcResult that records its timing, any error and the server's informational messages. Execute
' builds the two parameters, opens a connection from the stored credentials, and subscribes
' Proc_InfoMessage so that messages from the procedure are appended to _infoMessage during the
' call. Errors are captured into the result rather than rethrown. Related cache is expired and the
' connection is closed on every path.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants

Namespace Silos.SalesOrder_Confirm
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Collects info messages for the current Execute call only; it is replaced at the start of
    ''' each call and handed to the result in the Finally block.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) =
        New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "SalesOrder_Confirm"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so both no match and duplicate
            ' entries give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal SalesOrderID As Integer? = Nothing,
                            Optional ByVal Undo As Boolean = Nothing) As Framework.ProcResult
        Dim oProcResult As Framework.ProcResult

        Dim sqlParameters As New List(Of SqlParameter)
        Dim cmdTimeOutErrorMessage As String = Nothing
        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

            oProcResult = New Framework.ProcResult() With {.ProcName = "usp_ProcessSalesOrder_Confirm", .RootName = "SalesOrder_Confirm", .Parameters = sqlParameters, .ProcType = Enums.ProcType.PROCESS}

            ' The outer Finally hides the hourglass even when the inner block throws.
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            Dim SQLConnection As New Framework.Connection
            Dim sqlCommand As New SqlCommand

            Dim startTicks As Long = Date.Now.Ticks

            _infoMessage = New StringBuilder
            Try
                If SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(SQLConnection.ConnectionError)
                End If

                sqlCommand.Connection = SQLConnection.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrder_Confirm)
                sqlCommand.CommandText = oProcResult.ProcName
                sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                ' Attached only after the command has its connection, because the event belongs to
                ' the connection.
                AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                sqlCommand.ExecuteNonQuery()

                If Not Common.Helpers.APSV.IsWeb Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16320)

                oProcResult.Finalise(cmdTimeOutErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SqlException and other exceptions go into different Finalise arguments, so the
                ' result can tell database errors apart from other failures.
                oProcResult.Finalise(cmdTimeOutErrorMessage, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                oProcResult.Finalise(cmdTimeOutErrorMessage, startTicks, Nothing, ex, Nothing, False)
            Finally
                oProcResult.Information = _infoMessage
                ' The connection is still Nothing if OpenConn failed before it was assigned, so
                ' removing the handler is guarded.
                If sqlCommand.Connection IsNot Nothing Then
                    RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If SQLConnection IsNot Nothing Then SQLConnection.CloseConn()
                SQLConnection.Dispose()
            End Try

        Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke
        End Try

        Return oProcResult
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

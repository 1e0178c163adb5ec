' Runs the stored procedure usp_ProcessSalesOrderLine_UndoDestructionApproval for one sales order
' line and returns a ProcResult describing the outcome. Execute builds the parameter list, opens a
' connection from the stored credentials and runs the command. While the command runs, an
' InfoMessage handler collects server messages into a StringBuilder field that is copied into the
' result. SQL and other errors from this inner block are handed to Finalise on the result instead
' of being rethrown.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Resources.SharedLocale
Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLine_UndoDestructionApproval

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_UndoDestructionApproval"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so zero or duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property


    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Execute](
        Optional SalesOrderLineID As Integer? = Nothing
        ) As ProcResult

        Dim spParameters As New List(Of SqlParameter)
        Dim primaryKeyName As String = Nothing

        ' Activity time is stamped before any work, so it is updated even when the call later
        ' fails.
        APSV.LastActivityDateTime = Date.Now

        Try
            'Actual parameters of the proc / function
            spParameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

            Dim pr As New ProcResult With {
                .ProcName = "usp_ProcessSalesOrderLine_UndoDestructionApproval",
                .RootName = "SalesOrderLine_UndoDestructionApproval",
                .Parameters = spParameters,
                .ProcType = ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim sqlCommand = New SqlCommand()
            Dim startTicks = Date.Now.Ticks

            ' A new builder on each call keeps messages from an earlier Execute out of this
            ' result.
            _infoMessage = New StringBuilder
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' Turning a failed open into an exception sends it to the catch below, so the
                    ' error is recorded in the result.
                    Throw New Exception(conn.ConnectionError)
                End If

                sqlCommand.Connection = conn.Conn
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_UndoDestructionApproval)
                sqlCommand.CommandText = pr.ProcName

                sqlCommand.Parameters.AddRange(spParameters.ToArray)

                ' The handler is attached before execution so that messages raised during the run
                ' are captured.
                AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage         ' capture Print details

                sqlCommand.ExecuteNonQuery()

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20284)

                ' primaryKeyName is never assigned in this method, so Finalise always receives
                ' Nothing here.
                pr.Finalise(primaryKeyName, startTicks)

            Catch exSql As SqlException
                pr.Finalise(primaryKeyName, startTicks, sqlException:=exSql)
            Catch ex As Exception
                pr.Finalise(primaryKeyName, startTicks, exception:=ex)

            Finally
                ' This is set in Finally so that messages printed before an error are kept in the
                ' result.
                pr.Information = _infoMessage
                ' This guard is needed because Connection is set only after the open succeeded.
                If sqlCommand.Connection IsNot Nothing Then RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage        ' drop print  events
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return pr

        Finally
            ' The outer Finally hides the hourglass on every path, including failures while
            ' building parameters.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        ' Each server message is added as its own line.
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace

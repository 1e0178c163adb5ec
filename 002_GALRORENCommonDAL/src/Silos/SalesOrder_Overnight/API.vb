' Runs the overnight sales order stored procedure as a process call with no parameters and returns
' a ProcResult that carries its timing, any error and the server info messages. Messages raised on
' the connection while the procedure runs are collected into a per-call buffer and attached to the
' result. The Finally block always expires the related caches and closes the connection, whether
' the call succeeds or fails.
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_Overnight
  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each Execute and filled by Proc_InfoMessage during that call.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_Overnight"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

      Dim parameters As New List(Of SqlParameter)
      Dim user As String = Nothing

      Dim result As Framework.ProcResult

      APSV.LastActivityDateTime = Date.Now
      Try

        result = New Framework.ProcResult() With {.ProcName = "usp_ProcessSalesOrder_Overnight", .RootName = "SalesOrder_Overnight", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

        Call APSV.ShowDALHourGlass?.Invoke

        Dim conn As New Framework.Connection
        Dim cmd As New SqlCommand

        Dim startTick As Long = DateTime.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try

          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              ' A supplied override wins; otherwise the timeout configured for this procedure is
              ' used.
              .CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_Overnight))
              .CommandText = result.ProcName
              .Parameters.AddRange(parameters.ToArray)

              ' Captures server messages such as PRINT output while the procedure runs.
              AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
              .ExecuteNonQuery()
            End With

            ' Runs only outside the web host, and only after the procedure has completed without
            ' an exception.
            If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(21850)

            result.Finalise(user, startTick)

          Else

            ' The catch below records this connection failure on the result, so Execute returns a
            ' result instead of throwing.
            Throw New Exception(conn.ConnectionError)

          End If

        Catch ex As SqlException
          result.Finalise(user, startTick, , , ex)
        Catch ex As Exception
          result.Finalise(user, startTick, , ex)
        Finally
          ' Set in Finally so that messages received before a failure are still returned.
          result.Information = _infoMessage
          ' Detaches the handler so this instance is not kept subscribed to the connection's
          ' events.
          If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Cache expiry runs after failures as well as successes.
          Call CacheExpiry.ExpireProcessRelatedCache
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

      Finally
        Call APSV.HideDALHourGlass?.Invoke
      End Try

      Return result

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace

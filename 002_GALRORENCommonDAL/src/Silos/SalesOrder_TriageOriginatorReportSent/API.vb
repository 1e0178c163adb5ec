' Runs the stored procedure usp_ProcessSalesOrder_TriageOriginatorReportSent for an optional sales
' order and returns a ProcResult describing the run. Execute builds the parameter and opens a
' connection with the credentials given to the constructor. Proc_InfoMessage gathers PRINT output
' into a StringBuilder, and any SQL or general exception is recorded by finalising the result.
' Afterwards Execute detaches the handler, expires process-related cache and closes the
' connection, and the hourglass callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data
Imports Core = GALROREN.Common

Namespace Silos.SalesOrder_TriageOriginatorReportSent

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Rebuilt on every Execute call, so it holds only the messages of the latest run.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_TriageOriginatorReportSent"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item has the ID, so both a missing ID and a duplicated ID
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As Framework.ProcResult
      Dim paramList As New List(Of SqlClient.SqlParameter)
      Dim clientConnectionId As String = Nothing
      Core.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try
        ' NameOf yields "SalesOrderID", so the procedure's parameter must have that name.
        paramList.Add(Helpers.ParameterHelper.CreateParameter(NameOf(SalesOrderID), SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

        Dim procres As Framework.ProcResult = New Framework.ProcResult With {
        .ProcName = "usp_ProcessSalesOrder_TriageOriginatorReportSent",
        .RootName = NameOf(SalesOrder_TriageOriginatorReportSent),
        .Parameters = paramList,
        .ProcType = Constants.Enums.ProcType.PROCESS
        }

        Core.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim q As New Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        ' Taken before the connection opens, so the start time passed to Finalise includes
        ' connection time.
        Dim StartTick As Long = DateTime.Now.Ticks

        'variable to store PRINT statement output
        _infoMessage = New StringBuilder
        Try
          'open a connection to the configured Application database
          If q.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            ' A failed open becomes an ordinary exception, which the general Catch records in the
            ' result instead of it reaching the caller.
            Throw New Exception(q.ConnectionError)
          End If
          cmd.Connection = q.Conn

          'configure command
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Core.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_TriageOriginatorReportSent)
          cmd.CommandText = procres.ProcName

          'add params
          cmd.Parameters.AddRange(paramList.ToArray)

          ' Attached before execution so that messages printed during the run are captured; the
          ' Finally block removes it.
          AddHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

          'run the proc
          cmd.ExecuteNonQuery()
          ' The web cache expiry is saved, with this fixed value, only when not running as web.
          If Core.Helpers.APSV.IsWeb = False Then Core.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16657)
          procres.Finalise(clientConnectionId, StartTick, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          procres.Finalise(clientConnectionId, StartTick, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          procres.Finalise(clientConnectionId, StartTick, Nothing, ex, Nothing, False)

        Finally
          ' Set in Finally so the printed messages are returned whether the call succeeded or
          ' failed.
          procres.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Expire any API or process-related cache (API by [silo] Include Used attribute)
          CacheExpiry.ExpireProcessRelatedCache()
          If q IsNot Nothing Then q.CloseConn()
          q.Dispose()
        End Try

        Return procres
      Finally
        ' The outer Finally hides the hourglass even if building the parameter or result throws.
        Core.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Handles the connection's InfoMessage event, adding each message as its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace

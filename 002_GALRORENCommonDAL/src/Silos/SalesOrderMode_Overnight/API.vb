' Runs the overnight sales-order-mode process procedure with no parameters and reports the outcome
' as a ProcResult. Execute opens a connection and gathers every server info message into the
' result's Information text. Outside web mode it saves a web cache expiry entry once the procedure
' succeeds. Whatever the outcome, its Finally clears the related silo caches through CacheExpiry
' and closes the connection, and the hourglass hide callback runs last.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Silos
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderMode_Overnight
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and filled by Proc_InfoMessage while the command runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderMode_Overnight"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

      ' Stays empty; it serves both as the command's parameters and as those recorded on the
      ' result.
      Dim _ProcParams As New List(Of SqlParameter)
      Dim ResultMsg As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try

        Dim procResult As New ProcResult
        procResult.ProcName = "usp_ProcessSalesOrderMode_Overnight"
        procResult.RootName = "SalesOrderMode_Overnight"
        procResult.Parameters = _ProcParams
        procResult.ProcType = ProcType.PROCESS

        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim db As New Connection
        Dim cmd As New SqlCommand
        Dim RunOnDate As Long = Date.Now.Ticks

        _infoMessage = New StringBuilder
        Try

          If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

          'Command Setup
          cmd.Connection = db.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' Example: OverrideQueryTimeout 600 sets 600 seconds, while Nothing falls back to the
          ' timeout configured for this procedure.
          cmd.CommandTimeout = If(OverrideQueryTimeout IsNot Nothing, CInt(OverrideQueryTimeout), Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderMode_Overnight))
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(_ProcParams.ToArray)

          ' Attached before execution, so PRINT and low-severity messages raised during the run
          ' reach _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          ' Reached only when ExecuteNonQuery did not throw.
          If Not Common.Helpers.APSV.IsWeb Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21851)

          procResult.Finalise(ResultMsg,
                              RunOnDate,
                              Nothing,
                              Nothing,
                              Nothing,
                              False)

        Catch ex As SqlException

          procResult.Finalise(ResultMsg,
                              RunOnDate,
                              Nothing,
                              Nothing,
                              ex,
                              False)

        Catch ex As Exception

          procResult.Finalise(ResultMsg,
                              RunOnDate,
                              Nothing,
                              ex,
                              Nothing,
                              False)

        Finally

          procResult.Information = _infoMessage
          ' cmd.Connection is still Nothing when opening failed, and in that case the handler was
          ' never attached.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs even when the procedure failed, so the dependent caches are cleared on every
          ' call.
          CacheExpiry.ExpireProcessRelatedCache()
          If db IsNot Nothing Then db.CloseConn()
          db.Dispose()

        End Try

        Return procResult

      Finally

        Common.Helpers.APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

      ' Adds one line per message, in arrival order.
      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class
End Namespace

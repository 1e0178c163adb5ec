' Runs the usp_ProcessSalesOrderLine_AssetReportStatusID stored procedure as a process step with
' no parameters and reports the outcome as a ProcResult. Execute opens a connection and gathers
' server info messages through Proc_InfoMessage into a shared builder. It then runs the procedure
' and, outside web mode, saves a cache expiry entry. Its Finally attaches the collected messages,
' detaches the handler, expires process-related cache and closes the connection before the
' hourglass is hidden.
Imports GALROREN.Common.DAL.Constants
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_AssetReportStatusID

Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Collects server messages for the current Execute call; it is reset at the start of each call
  ''' and copied onto the result afterwards.
  ''' </summary>
  Private _infoMessage As System.Text.StringBuilder
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_AssetReportStatusID"

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item As Framework.CacheItem) As Boolean
                                   Return item.CacheItemID = id
                                 End Function).Count = 1
    End Get
  End Property

  Public Function Execute(
                 Optional OverrideQueryTimeout As Integer? = Nothing
                 ) As Framework.ProcResult

    ' Left empty because the procedure is called without parameters; the same list is recorded on
    ' the result.
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim compositeUsername As String = Nothing

    Common.Helpers.APSV.LastActivityDateTime = Date.Now()

    Try
      Dim PR As New Framework.ProcResult With {
                 .ProcName = "usp_ProcessSalesOrderLine_AssetReportStatusID",
                 .RootName = "SalesOrderLine_AssetReportStatusID",
                 .Parameters = params,
                 .ProcType = Enums.ProcType.PROCESS
               }

      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Dim DB As New Framework.Connection
      Dim comm As New SqlClient.SqlCommand

      Dim procResultTicks As Long = Date.Now.Ticks

      _infoMessage = New Text.StringBuilder
      Try
        If Not DB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(DB.ConnectionError)
        End If
        comm.Connection = DB.Conn
        comm.CommandType = CommandType.StoredProcedure
        ' An explicit timeout takes precedence over the per-procedure setting; for example, an
        ' OverrideQueryTimeout of 120 gives 120 seconds whatever is configured.
        comm.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_AssetReportStatusID))
        comm.CommandText = PR.ProcName
        comm.Parameters.AddRange(params.ToArray)

        ' Attached before the procedure runs so that PRINT output and low-severity messages it
        ' raises are captured.
        AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
        comm.ExecuteNonQuery()

        ' Only non-web clients save this expiry entry, and the number is passed exactly as
        ' written.
        If Not Common.Helpers.APSV.IsWeb Then Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19951)

        PR.Finalise(compositeUsername, procResultTicks, Nothing, Nothing, Nothing, False)

      Catch sqlExp As SqlClient.SqlException
        PR.Finalise(compositeUsername, procResultTicks, Nothing, Nothing, sqlExp, False)
      Catch exp As Exception
        PR.Finalise(compositeUsername, procResultTicks, Nothing, exp, Nothing, False)
      Finally
        PR.Information = _infoMessage
        ' Connection stays Nothing when opening failed before it was assigned, so the handler is
        ' removed only when one was attached.
        If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
        CacheExpiry.ExpireProcessRelatedCache()
        DB.CloseConn()
        DB.Dispose()
      End Try

      Return PR
    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
  ''' <summary>
  ''' Appends each message on its own line; it is raised by the connection's event, so it relies on
  ''' Execute having created _infoMessage first.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub


End Class

End Namespace

' Runs the stored procedure usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID with
' five optional values and returns a ProcResult describing the outcome. Execute builds the SQL
' parameters, opens a connection with the stored credentials, and attaches an info-message handler
' that gathers server messages into a StringBuilder field. It then runs the procedure. On success
' or failure alike, Execute finalises the result, attaches the gathered messages, expires
' process-related cache and closes the connection.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Replaced at the start of each database call and filled by Proc_InfoMessage while the procedure
  ''' runs; the filled builder is then handed to the result.
  ''' </summary>
  Private _infoMessage As System.Text.StringBuilder

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "StockLocation_AssignAllDispatchPalletDispatchLoadID"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item has the id, so both zero matches and duplicate matches
      ' give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(Optional DispatchLoadID As Integer? = Nothing, Optional DispatchOrderID As Integer? = Nothing, Optional DispatchPalletStockLocationName As String = Nothing, Optional LocationID As Integer? = Nothing, Optional StockLocationStockLocationID As Integer? = Nothing) As ProcResult
    ' All five parameters are added unconditionally, even when an argument is Nothing, so the
    ' procedure always receives every parameter.
    Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
    Dim validation As String = Nothing : APSV.LastActivityDateTime = Date.Now
    Try
      params.Add(ParameterHelper.CreateParameter("DispatchLoadID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DispatchLoadID))
      params.Add(ParameterHelper.CreateParameter("DispatchOrderID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DispatchOrderID))
      params.Add(ParameterHelper.CreateParameter("DispatchPalletStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, DispatchPalletStockLocationName))
      params.Add(ParameterHelper.CreateParameter("LocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, LocationID))
      params.Add(ParameterHelper.CreateParameter("StockLocationStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, StockLocationStockLocationID))

      Dim Result As New ProcResult With {.ProcName = "usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID", .RootName = "StockLocation_AssignAllDispatchPalletDispatchLoadID", .Parameters = params, .ProcType = Enums.ProcType.PROCESS}
      APSV.ShowDALHourGlass?.Invoke()
      Using conn As New Connection
        Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
        Dim msStart As Long = Date.Now.Ticks
        _infoMessage = New Text.StringBuilder 'capture this
        Try
          ' A failed open throws with the connection's error text, which the general Exception
          ' handler below turns into a failed result instead of letting it escape.
          If (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then Throw New Exception(conn.ConnectionError)

          cmd.Connection = conn.Conn
          cmd.CommandType = System.Data.CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_AssignAllDispatchPalletDispatchLoadID)

          cmd.CommandText = Result.ProcName
          cmd.Parameters.AddRange(params.ToArray())
          ' Attached before execution so messages raised by the procedure reach _infoMessage, and
          ' removed in Finally so the handler does not stay on the connection after this call.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          ' Reached only when ExecuteNonQuery did not throw, and only outside the web host.
          If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(20681)
          Result.Finalise(validation, msStart)

        Catch ex1 As Microsoft.Data.SqlClient.SqlException
          ' SQL errors and other errors are passed in different Finalise argument positions, so
          ' the result can tell them apart.
          Result.Finalise(validation, msStart, , , ex1)
        Catch ex As Exception
          Result.Finalise(validation, msStart, , ex)
        Finally
          Result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs after success and failure alike, so related cache is expired even when the
          ' procedure failed.
          CacheExpiry.ExpireProcessRelatedCache()
          If (conn IsNot Nothing) Then conn.CloseConn()
        End Try
      End Using
      Return Result
    Finally
      ' Runs on every exit, including exceptions, so the busy indicator is hidden.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function


  ''' <summary>
  ''' Each server message becomes its own line, and this depends on Execute having created
  ''' _infoMessage before attaching the handler.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace

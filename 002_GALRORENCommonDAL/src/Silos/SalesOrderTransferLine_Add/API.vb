' Runs the stored procedure usp_ProcessSalesOrderTransferLine_Add for one sales order and line,
' and returns a ProcResult that describes the outcome. Execute builds the two parameters and opens
' a connection with the credentials given to the constructor. It then runs the procedure without
' reading rows and hands any exception to ProcResult.Finalise instead of rethrowing it. Server
' info messages are gathered by Proc_InfoMessage into a per-call buffer that ends up in
' ProcResult.Information. Whatever the outcome, the sales-order related caches are cleared and the
' connection is closed afterwards.
Imports GALROREN.Common.Constants
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_Add

Public Class API

#Region " Constructor + Private Vars"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Reset at the start of each Execute and filled by Proc_InfoMessage, so it holds messages from
  ''' the latest call only.
  ''' </summary>
  Private _infoMessage As Text.StringBuilder

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "SalesOrderTransferLine_Add"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id, so no match and two matches both give
      ' False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function Execute(
  Optional ByVal SalesOrderID As Integer? = Nothing,
  Optional ByVal SalesOrderLineID As Integer? = Nothing
)As Framework.ProcResult
    Dim proc As Framework.ProcResult
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim processName As String = Nothing
    Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

    Try

      params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
      params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

      Dim procName As String = "usp_ProcessSalesOrderTransferLine_Add"
      proc = New Framework.ProcResult With {.ProcName = procName, .RootName = "SalesOrderTransferLine_Add", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}
      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
      Using connection As New DAL.Framework.Connection
        Dim command As New SqlClient.SqlCommand
        Dim executeStart As Long = DateTime.Now.Ticks
        _infoMessage = New System.Text.StringBuilder()
        Try
          ' A failed open is turned into an exception so the general Catch below records
          ' connection.ConnectionError through Finalise like any other failure.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If
          command.Connection = connection.Conn
          command.CommandType = CommandType.StoredProcedure
          command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLine_Add)
          command.CommandText = proc.ProcName
          command.Parameters.AddRange(params.ToArray)
          AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          command.ExecuteNonQuery()
          If Not Common.Helpers.APSV.IsWeb Then
            Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18752)
          End If
          proc.Finalise(processName, executeStart, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          ' SqlException is caught first and passed in its own argument slot; if the general Catch
          ' came first it would take SQL errors into the other slot.
          proc.Finalise(processName, executeStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          proc.Finalise(processName, executeStart, Nothing, ex, Nothing, False)
        Finally
          proc.Information = _infoMessage
          If command.Connection IsNot Nothing Then
            RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs in Finally, so the related caches are cleared even when the procedure failed.
          CacheExpiry.ExpireProcessRelatedCache()
          If connection IsNot Nothing Then connection.CloseConn()
        End Try
      End Using

      Return proc

    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
End Class
End Namespace

' Runs the usp_ProcessSalesOrderTransferLine_ServiceContractID stored procedure for a sales order
' and returns a ProcResult carrying the output count, timing and any error. Execute opens its own
' connection and, while the command runs, routes server info messages into _infoMessage through
' Proc_InfoMessage. Afterwards it clears the related silo caches through CacheExpiry whether the
' call succeeded or not. The show and hide hourglass callbacks bracket the whole call.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.SalesOrderTransferLine_ServiceContractID
  Public Class API

#Region " Fields "

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Rebuilt at the start of each Execute and attached to that call's result, so it only holds
    ''' messages from the latest run.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Properties "

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderTransferLine_ServiceContractID"

#End Region

#Region " CacheExists "

    ''' <summary>
    ''' Default property, so an instance can be indexed by ID. It yields True only when exactly one
    ''' cached item has that ID, so no match or a duplicate both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Dim cacheItems = From item In CacheItemList
                         Where item.CacheItemID = id
        Return cacheItems.Count = 1
      End Get
    End Property

#End Region

#Region " Execute "

    Public Function Execute(
     Optional ByVal SalesOrderID As System.Int32? = Nothing,
     Optional ByVal SalesOrderTransferLineCount As System.Int32? = Nothing
     ) As Framework.ProcResult

      Const procName As String = "usp_ProcessSalesOrderTransferLine_ServiceContractID"
      ' Used both to look up the command timeout and as the key saved to the web cache expiry
      ' list.
      Const procCacheDependencyID As Integer = 18747

      Dim procResult As Framework.ProcResult
      Dim [Parameters] As New List(Of SqlClient.SqlParameter)

      Dim errorMessage As String = Nothing

      LastActivityDateTime = DateTime.Now

      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        ' InputOutput lets the procedure write the line count back into this parameter, which is
        ' read after execution.
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderTransferLineCount", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderTransferLineCount))

        procResult = New Framework.ProcResult With {
          .ProcName = procName,
          .RootName = "SalesOrderTransferLine_ServiceContractID",
          .Parameters = [Parameters],
          .ProcType = Constants.Enums.ProcType.PROCESS
        }

        ' The outer Try/Finally makes HideDALHourGlass run even when building the parameters or
        ' the result throws.
        ShowDALHourGlass?.Invoke()

        Dim conn As New Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        _infoMessage = New Text.StringBuilder
        Try

          ' A failed open is turned into an exception so it reaches the general Catch and is
          ' recorded in the result rather than escaping.
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = DataLayer.GetQueryTimeout(procCacheDependencyID)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange([Parameters].ToArray)

          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          '' Populate the OUTPUT param ''
          If cmd.Parameters("@SalesOrderTransferLineCount").Value Is DBNull.Value Then
            ' DBNull cannot be cast to Integer?, so a NULL output is mapped to Nothing explicitly.
            procResult.ReturnValue = Nothing
          Else
            procResult.ReturnValue = DirectCast(cmd.Parameters("@SalesOrderTransferLineCount").Value, Integer?)
          End If

          If Not IsWeb Then
            ' Only non-web callers record the expiry for this procedure.
            DataLayer.DBWebCacheExpiry.Save(procCacheDependencyID)
          End If

          procResult.Finalise(errorMessage, startTicks)

        Catch sqlEx As SqlClient.SqlException

          ' Errors are not rethrown. SQL exceptions and other exceptions go into different
          ' optional arguments of Finalise, and the caller inspects the returned ProcResult.
          procResult.Finalise(errorMessage, startTicks, , , sqlEx)

        Catch ex As Exception

          procResult.Finalise(errorMessage, startTicks, , ex)

        Finally

          ' Info messages are attached even when the call failed, since they may explain the
          ' error.
          procResult.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Related caches are cleared on success and on failure alike, so later reads of those
          ' silos are not served from entries cached before this call.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()

        End Try

        Return procResult
      Finally
        HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' Handler for the connection's InfoMessage event, attached only while the command runs; each
    ''' message becomes one line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

  End Class

End Namespace

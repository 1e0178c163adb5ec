' Runs the stored procedures that commit or delete the transfer lines of a sales order. Each
' procedure has its own API class, which opens a connection from the credentials it was built
' with, collects the server's info messages and returns a ProcResult. Exceptions raised while the
' procedure runs are caught and recorded in that result rather than thrown. After every run,
' whether it succeeded or failed, a CacheExpiry routine clears cached item lists held by the data
' layer.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderTransferLine_Add
Partial Public Class CacheExpiry
End Class
End Namespace

Namespace Silos.SalesOrderTransferLine_Commit
''' <summary>
''' Holds the credentials for one database and runs the commit procedure each time Execute is
''' called.
''' </summary>
Public Class API

#Region " Constructor "
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Replaced with a new builder at the start of each Execute and filled by Proc_InfoMessage, so it
  ''' only holds messages from the latest call.
  ''' </summary>
  Private _infoMessage As System.Text.StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "SalesOrderTransferLine_Commit"
  ''' <summary>
  ''' Counts the cached items carrying the id and is True only when there is exactly one. An empty
  ''' list gives 0 and so False. Two items with id 5 give 2, which is also False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      Return (From item As Framework.CacheItem In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Public Methods "

  ''' <summary>
  ''' SalesOrderID is sent to the procedure as a single integer input parameter.
  ''' </summary>
  Public Function Execute(
      Optional ByVal SalesOrderID? As Int32 = Nothing) As Framework.ProcResult

    Dim _spParams As New List(Of SqlClient.SqlParameter)
    Dim _procResult As Framework.ProcResult
    Dim errMessage As String = Nothing
    ' The activity time is stamped before any parameter or connection work, so a call counts as
    ' activity even if it later fails.
    APSV.LastActivityDateTime = DateTime.Now

    Try

      _spParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

      _procResult = New Framework.ProcResult With
      {
        .ProcName = "usp_ProcessSalesOrderTransferLine_Commit",
        .RootName = "SalesOrderTransferLine_Commit",
        .Parameters = _spParams,
        .ProcType = Constants.Enums.ProcType.PROCESS
      }

      ' The hourglass is hidden by the outer Finally on every exit path, including when an
      ' exception escapes before the connection is made.
      APSV.ShowDALHourGlass?.Invoke()

      Using _conn As New Framework.Connection
        Dim _command As New SqlClient.SqlCommand
        ' Ticks are taken before the connection is opened, so the duration passed to Finalise
        ' includes the time spent connecting.
        Dim _commandExecutionStart As Long = DateTime.Now.Ticks

        _infoMessage = New Text.StringBuilder
        Try

          ' A failed open becomes an exception carrying the connection's error text. The general
          ' Catch below then records it in the result instead of letting it reach the caller.
          If _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(_conn.ConnectionError)
          End If

          _command.Connection = _conn.Conn
          _command.CommandType = CommandType.StoredProcedure
          _command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLine_Commit)
          _command.CommandText = _procResult.ProcName
          _command.Parameters.AddRange(_spParams.ToArray)

          ' The handler is attached before execution so that messages raised while the procedure
          ' runs are captured. It is detached in Finally.
          AddHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          _command.ExecuteNonQuery()
          ' Runs only outside the web host, and only after ExecuteNonQuery returned without
          ' throwing. It passes this procedure's fixed code to the web cache expiry store.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20338)

          _procResult.Finalise(errMessage, _commandExecutionStart)
        Catch ex As SqlClient.SqlException
          ' SqlException is caught before the general Exception because it derives from it. Each
          ' type goes into its own argument slot of Finalise.
          _procResult.Finalise(errMessage, _commandExecutionStart, Nothing, Nothing, ex)
        Catch ex As Exception
          _procResult.Finalise(errMessage, _commandExecutionStart, Nothing, ex, Nothing)
        Finally
          ' Runs on success and on failure, so the result always carries whatever messages arrived
          ' before the end.
          _procResult.Information = _infoMessage
          ' Connection is only assigned once the open succeeds. If the open fails it is still
          ' Nothing, and detaching from it unguarded would throw inside Finally.
          If _command.Connection IsNot Nothing Then RemoveHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Caches are cleared even when the procedure failed, since a partial run may still have
          ' changed data.
          CacheExpiry.ExpireProcessRelatedCache()
          If _conn IsNot Nothing Then _conn.CloseConn()
        End Try

      End Using

      ' Failures inside the connection block have already been turned into the result, so callers
      ' inspect it instead of catching.
      Return _procResult
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
  ''' <summary>
  ''' Each server message is appended on its own line, in the order it arrives.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region


End Class
End Namespace

Namespace Silos.SalesOrderTransferLine_Commit
Partial Public Class CacheExpiry
  ''' <summary>
  ''' Empties the cached item lists of each data-layer entry listed below. These are views over
  ''' assets, sales orders, sales order lines, service contracts and transfer lines.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
    APSV.DataLayer.Asset_Search.CacheItemList.Clear()
    APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
    APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
    APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
  End Sub
End Class
End Namespace
Namespace Silos.SalesOrderTransferLine_Delete
''' <summary>
''' Works step for step like the commit API above. It differs only in the procedure name, the
''' timeout key and the expiry code it saves.
''' </summary>
Public Class API

#Region " Constructor "
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  Private _infoMessage As System.Text.StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "SalesOrderTransferLine_Delete"
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      Return (From item As Framework.CacheItem In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Public Methods "

  Public Function Execute(
          Optional ByVal SalesOrderID? As Int32 = Nothing) As Framework.ProcResult

    Dim _spParams As New List(Of SqlClient.SqlParameter)
    Dim _procResult As Framework.ProcResult
    Dim errMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now

    Try

      _spParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

      _procResult = New Framework.ProcResult With
      {
        .ProcName = "usp_ProcessSalesOrderTransferLine_Delete",
        .RootName = "SalesOrderTransferLine_Delete",
        .Parameters = _spParams,
        .ProcType = Constants.Enums.ProcType.PROCESS
      }

      APSV.ShowDALHourGlass?.Invoke()

      Using _conn As New Framework.Connection
        Dim _command As New SqlClient.SqlCommand
        Dim _commandExecutionStart As Long = DateTime.Now.Ticks

        _infoMessage = New Text.StringBuilder
        Try

          If _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(_conn.ConnectionError)
          End If

          _command.Connection = _conn.Conn
          _command.CommandType = CommandType.StoredProcedure
          _command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLine_Delete)
          _command.CommandText = _procResult.ProcName
          _command.Parameters.AddRange(_spParams.ToArray)

          AddHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          _command.ExecuteNonQuery()
          ' Uses its own fixed code for the web cache expiry store, and as in commit only outside
          ' the web host and after a run that did not throw.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18751)

          _procResult.Finalise(errMessage, _commandExecutionStart)

        Catch ex As SqlClient.SqlException
          _procResult.Finalise(errMessage, _commandExecutionStart, Nothing, Nothing, ex)
        Catch ex As Exception
          _procResult.Finalise(errMessage, _commandExecutionStart, Nothing, ex, Nothing)
        Finally
          _procResult.Information = _infoMessage
          If _command.Connection IsNot Nothing Then RemoveHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs on every path, successful or not, before the connection is closed.
          CacheExpiry.ExpireProcessRelatedCache()
          If _conn IsNot Nothing Then _conn.CloseConn()
        End Try

      End Using

      Return _procResult
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
  ''' <summary>
  ''' Appends each server message to the builder created by the current Execute.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

End Class

End Namespace

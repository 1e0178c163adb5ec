' Runs the stored procedure usp_ProcessSalesOrderTransferLine_AddAllServiceContract with twelve
' optional filter values, and returns a ProcResult that describes the outcome. Execute turns each
' argument into an input parameter and opens a connection with the credentials given to the
' constructor. It then runs the procedure without reading rows and passes any exception to
' ProcResult.Finalise rather than letting it escape. Info messages raised by the server during the
' call are collected by Proc_InfoMessage into a buffer that is copied onto the result. Afterwards,
' on success or failure, CacheExpiry in this namespace clears the related cached lists and the
' connection is closed.
Imports GALROREN.Common.Constants
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_AddAllServiceContract

Public Class API

#Region " Constructor + Private Vars"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  ''' <summary>
  ''' Shared between Execute and the InfoMessage handler, and replaced with a fresh builder on each
  ''' Execute.
  ''' </summary>
  Private _infoMessage As Text.StringBuilder

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "SalesOrderTransferLine_AddAllServiceContract"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' Counts matches and requires exactly one, so a duplicated id reads as not cached.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Every argument is optional and defaults to Nothing, and all twelve are always added whether
  ''' set or not, so the procedure receives the full parameter list on each call.
  ''' </summary>
  Public Function Execute(
  Optional ByVal AssetModelID As Integer? = Nothing,
  Optional ByVal AssetSerialNo As String = Nothing,
  Optional ByVal AssetTypeID As Integer? = Nothing,
  Optional ByVal ConsignmentClientID As Integer? = Nothing,
  Optional ByVal CurrentSalesOrderID As Integer? = Nothing,
  Optional ByVal CurrentServiceContractID As Integer? = Nothing,
  Optional ByVal FilterAssetStatusID As Integer? = Nothing,
  Optional ByVal LocationID As Integer? = Nothing,
  Optional ByVal ManufacturerID As Integer? = Nothing,
  Optional ByVal SalesOrderID As Integer? = Nothing,
  Optional ByVal StockCageStockLocationName As String = Nothing,
  Optional ByVal CriticalFailureCategoryID As Integer? = Nothing
)As Framework.ProcResult
    Dim proc As Framework.ProcResult
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim processName As String = Nothing
    Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

    Try

      params.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
      ' The two text filters, AssetSerialNo and StockCageStockLocationName, are typed VarChar; the
      ' other ten are Int.
      params.Add(Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
      params.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
      params.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
      params.Add(Helpers.ParameterHelper.CreateParameter("CurrentSalesOrderID", SqlDbType.Int, ParameterDirection.Input, CurrentSalesOrderID))
      params.Add(Helpers.ParameterHelper.CreateParameter("CurrentServiceContractID", SqlDbType.Int, ParameterDirection.Input, CurrentServiceContractID))
      params.Add(Helpers.ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID))
      params.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
      params.Add(Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
      params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
      params.Add(Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
      params.Add(Helpers.ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID))

      Dim procName As String = "usp_ProcessSalesOrderTransferLine_AddAllServiceContract"
      ' The ProcResult is built before the connection opens, so there is a result object to
      ' finalise and return even if opening fails.
      proc = New Framework.ProcResult With {.ProcName = procName, .RootName = "SalesOrderTransferLine_AddAllServiceContract", .Parameters = params, .ProcType = Constants.Enums.ProcType.PROCESS}
      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
      Using connection As New DAL.Framework.Connection
        Dim command As New SqlClient.SqlCommand
        ' Ticks are taken before the connection opens, so any duration Finalise works out from
        ' them includes connection time.
        Dim executeStart As Long = DateTime.Now.Ticks
        _infoMessage = New System.Text.StringBuilder()
        Try
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If
          command.Connection = connection.Conn
          command.CommandType = CommandType.StoredProcedure
          ' The timeout is looked up per procedure from the DataLayer rather than fixed here.
          command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderTransferLine_AddAllServiceContract)
          command.CommandText = proc.ProcName
          command.Parameters.AddRange(params.ToArray)
          ' The handler is attached just before execution and detached in Finally, so messages are
          ' caught for this call only.
          AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          command.ExecuteNonQuery()
          If Not Common.Helpers.APSV.IsWeb Then
            Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19076)
          End If
          proc.Finalise(processName, executeStart, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
          proc.Finalise(processName, executeStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ' Reached for anything other than a SqlException, including the exception thrown for a
          ' failed open, whose message is connection.ConnectionError.
          proc.Finalise(processName, executeStart, Nothing, ex, Nothing, False)
        Finally
          proc.Information = _infoMessage
          If command.Connection IsNot Nothing Then
            RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache()
          If connection IsNot Nothing Then connection.CloseConn()
        End Try
      End Using

      Return proc

    Finally
      ' Sits in the outer Finally, so the hourglass is hidden on every exit path; the
      ' null-conditional call does nothing when no delegate is set.
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
End Class
End Namespace

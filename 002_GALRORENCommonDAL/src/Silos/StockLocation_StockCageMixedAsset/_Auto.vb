' Runs the usp_ProcessStockLocation_StockCageMixedAsset stored procedure with no parameters and
' returns a ProcResult describing the outcome. Execute opens a connection, collects server info
' messages through Proc_InfoMessage, and records success or failure via Finalise. Afterwards
' CacheExpiry clears the cached list held by the shared DataLayer.
Imports Microsoft.Data
Namespace Silos.StockLocation_StockCageMixedAsset
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  Private _infoMessage As System.Text.StringBuilder
  Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "StockLocation_StockCageMixedAsset"

#Region "API Constructor"
  ''' <summary>
  ''' Does not validate the existence of database objects/securities/permissions/etc. until Execute is called.
  ''' </summary>
  ''' <param name="appDbCredentials"></param>
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Cache"
  ''' <summary>
  ''' True only when exactly one cached item has this id, so zero matches or duplicates give False.
  ''' </summary>
  Default ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property
#End Region

#Region "Execute Proc"
  Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult
    ' No parameters are ever added, so the procedure runs with none, and procResult.Parameters
    ' points at this same empty list.
    Dim p As New List(Of SqlClient.SqlParameter) 'Parameter List
    Dim CompositeUsername As String = Nothing

    Common.Helpers.APSV.LastActivityDateTime = Date.Now
    Try
      Dim procResult As New Framework.ProcResult() With {
          .ProcName = "usp_ProcessStockLocation_StockCageMixedAsset",
          .RootName = "StockLocation_StockCageMixedAsset",
          .Parameters = p,
          .ProcType = Constants.Enums.ProcType.PROCESS
      }
      ' The hourglass delegates may be unset, so ?.Invoke skips them; the outer Finally hides it
      ' even when an exception is raised.
      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Dim d As New Framework.Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim procStart As Int64 = Date.Now.Ticks
      _infoMessage = New Text.StringBuilder
      Try
        'returns false if failure making conn.  meaning the user hasn't provided db connection details, cannot be used
        If d.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          Throw New Exception(d.ConnectionError)
        End If

        cmd.Connection = d.Conn
        cmd.CommandType = CommandType.StoredProcedure
        ' A supplied override wins: passing 120 gives a 120-second timeout, while Nothing falls
        ' back to the configured timeout for this procedure.
        cmd.CommandTimeout = If(OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_StockCageMixedAsset))
        cmd.CommandText = procResult.ProcName
        cmd.Parameters.AddRange(p.ToArray)

        ' The handler is attached before execution so that server messages raised during the call
        ' reach _infoMessage.
        AddHandler cmd.Connection.InfoMessage,
          AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()

        procResult.Finalise(CompositeUsername, procStart)
      Catch ex As SqlClient.SqlException
        procResult.Finalise(CompositeUsername, procStart, sqlException:=ex)
      Catch ex As Exception
        procResult.Finalise(CompositeUsername, procStart, exception:=ex)
      Finally
        procResult.Information = _infoMessage
        If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' Runs after every attempt, successful or not.
        CacheExpiry.ExpireProcessRelatedCache()
        If Not d Is Nothing Then
          d.CloseConn()
        End If
        d.Dispose()
      End Try
      Return procResult
    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region

End Class
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    Common.Helpers.APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
  End Sub
End Class
End Namespace

Imports GALROREN.Common.DAL.Constants
Imports Microsoft.Data
Namespace Silos.StockLocation_StockCageParentStockLocationID
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  Private _infoMessage As System.Text.StringBuilder
  Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "StockLocation_StockCageParentStockLocationID"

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
  Default ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      ' True only when exactly one cached item has this id. No match and duplicate matches both
      ' give False.
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property
#End Region

#Region "Execute Proc"
  ''' <summary>
  ''' Both values are sent as procedure parameters. WebUID is used only for the permission checks
  ''' and is never sent to the procedure.
  ''' </summary>
  Public Function Execute(Optional ParentStockLocationName As String = Nothing, Optional StockLocationID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As Framework.ProcResult
    Dim p As New List(Of SqlClient.SqlParameter) 'Parameter List
    Dim CompositeUsername As String = Nothing

    Common.Helpers.APSV.LastActivityDateTime = Date.Now
    Try
      p.Add(DAL.Helpers.ParameterHelper.CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
      p.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

      Dim procResult As New Framework.ProcResult() With {
          .ProcName = "usp_ProcessStockLocation_StockCageParentStockLocationID",
          .RootName = "StockLocation_StockCageParentStockLocationID",
          .Parameters = p,
          .ProcType = Constants.Enums.ProcType.PROCESS
      }
      'If we are running on the web & we haven't provided a WebUID, then throw error
      If Common.Helpers.APSV.IsWeb Then
        ' On the web a WebUID is required. Without one, the result is finalised with the last flag
        ' set and returned before any connection is opened.
        If Not WebUID.HasValue Then
          procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return procResult
        End If
      End If

      'Check users role allows them to perform this action
      If WebUID.HasValue Then
        'Get the CompositeUsername for the UID, so it can be logged as a field in the DB Cache record
        Dim result = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not result.Success Then 'helpful info has already been logged in (cache & exception) so simply pass results back the return variable
          procResult.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage)
          Return procResult
        End If
        ' Reads row 0 once the lookup succeeds, so a successful lookup must return at least one
        ' row.
        CompositeUsername = result.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        ' The role check uses key 523 and the USERROLEID from the same user row.
        result = Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, result.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
        If Not result.Success Then 'helpful info has already been logged in (cache & exception) so simply pass results back the return variable
          procResult.Finalise(CompositeUsername, Nothing, result.ExtendedErrorMessage)
          Return procResult
        End If
        ' A successful but empty result means the role lacks permission, and the call stops here
        ' with a message.
        If Common.Helpers.GeneralHelpers.IsEmpty(result.Data) Then
          procResult.Finalise(CompositeUsername, Nothing, "The current user does not have role security permission to edit this data")
          Return procResult
        End If
      End If

      ' The hourglass shows only once the checks pass. The early returns above still go through
      ' the outer Finally, so Hide can run without a matching Show.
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
        ' There is no timeout override here. 20241 is also the key passed to DBWebCacheExpiry.Save
        ' below.
        cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_StockCageParentStockLocationID)
        cmd.CommandText = procResult.ProcName
        cmd.Parameters.AddRange(p.ToArray)

        AddHandler cmd.Connection.InfoMessage,
          AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()

        'this ensures proc_Processes are not cached, just the GET (calling the GET returns the lastmodifieddate which is definitely used)
        If Not Common.Helpers.APSV.IsWeb Then
          ' Only runs off the web. It sits after ExecuteNonQuery, so a failed procedure does not
          ' record the web cache expiry.
          Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20241) 'this is called by the Broadcaster.  It ensures the WebAPI cache is expired for all records of the same type as this proc.
        End If

        procResult.Finalise(CompositeUsername, procStart)
      Catch ex As SqlClient.SqlException
        procResult.Finalise(CompositeUsername, procStart, sqlException:=ex)
      Catch ex As Exception
        procResult.Finalise(CompositeUsername, procStart, exception:=ex)
      Finally
        procResult.Information = _infoMessage
        If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' Clears the local cache whatever the outcome, but the early returns above skip it.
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
End Namespace

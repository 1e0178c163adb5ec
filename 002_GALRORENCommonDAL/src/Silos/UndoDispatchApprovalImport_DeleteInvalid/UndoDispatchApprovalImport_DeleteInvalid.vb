' Runs the usp_ProcessUndoDispatchApprovalImport_DeleteInvalid process procedure for an optional
' dispatch order and reports the outcome as a ProcResult. API.Execute builds the parameter, opens
' its own connection, listens for server info messages while the procedure runs, and records
' success or the caught exception through Finalise. Whatever the outcome, its Finally block copies
' the collected messages onto the result and calls CacheExpiry.ExpireProcessRelatedCache. That
' call passes the cache lists of the dispatch, stock-location, asset-event and undo-approval silos
' to Helpers.Extensions.Clear.
Imports System.Collections.Concurrent, System.Collections.Generic, System.Text
Imports GALROREN.Common.DAL.Framework, GALROREN.Common.DAL.Constants.Enums, GALROREN.Common.Helpers
Imports Microsoft.Data
Namespace Silos.UndoDispatchApprovalImport_DeleteInvalid

#Region " Cache Expiry "
Public Class CacheExpiry

  ''' <summary>
  ''' Passes each listed silo's CacheItemList to Helpers.Extensions.Clear; this covers every silo
  ''' whose data the undo-import process can change.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    Helpers.Extensions.Clear(APSV.DataLayer.AssetEvent.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_List.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_ItemList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_ItemReportList.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.StockLocation_Summary.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.UndoDispatchApproval_InvalidImport.CacheItemList)
    Helpers.Extensions.Clear(APSV.DataLayer.UndoDispatchApproval_ValidImport.CacheItemList)
  End Sub

End Class
#End Region

#Region " API "
Public Class API

  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
  ''' <summary>
  ''' Collects the server messages for one Execute call; it is replaced with a new builder at the
  ''' start of each call.
  ''' </summary>
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "UndoDispatchApprovalImport_DeleteInvalid"

  Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#Region " Properties "
  Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property
#End Region

#Region " Execute "
  ''' <summary>
  ''' Execute also serves as the result variable; the ProcResult built below is what the caller
  ''' receives.
  ''' </summary>
  Public Function Execute(Optional DispatchOrderID? As Integer = Nothing
                          ) As ProcResult
    Dim params As New List(Of SqlClient.SqlParameter)
    Dim currentLogin As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' The parameter is always added; when DispatchOrderID is omitted its value is left as
      ' Nothing.
      params.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", Data.SqlDbType.Int, Data.ParameterDirection.Input, DispatchOrderID))

      Execute = New ProcResult With {
                  .ProcName = "usp_ProcessUndoDispatchApprovalImport_DeleteInvalid",
                  .RootName = "UndoDispatchApprovalImport_DeleteInvalid",
                  .Parameters = params,
                  .ProcType = ProcType.PROCESS
                }

      ' Shown before the connection opens; the outer Finally hides it again on every path.
      APSV.ShowDALHourGlass?.Invoke()

      Dim SQLConn As New Framework.Connection
      Dim SQLCmd As New SqlClient.SqlCommand
      Dim i_queryid As Long = Date.Now.Ticks

      _infoMessage = New StringBuilder
      Try
        ' An open failure is raised so the general Catch records ConnectionError through Finalise.
        If Not SQLConn.OpenConn(_AppDBCredentials.Server, _AppDBCredentials.Database, _AppDBCredentials.UserName, _AppDBCredentials.Password) Then Throw New Exception(SQLConn.ConnectionError)

        With SQLCmd
          .Connection = SQLConn.Conn
          .CommandType = CommandType.StoredProcedure
          .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessUndoDispatchApprovalImport_DeleteInvalid)
          .CommandText = Execute.ProcName
          .Parameters.AddRange(params.ToArray)
        End With

        ' add the InfoMessage handler
        ' The handler is attached before the procedure runs, so every server message it sends
        ' during the call is collected.
        AddHandler SQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' No rows are read back; the result comes from Finalise and the collected messages.
        SQLCmd.ExecuteNonQuery()
        Execute.Finalise(currentLogin, i_queryid, Nothing, Nothing, Nothing, False)

      Catch sqex As SqlClient.SqlException
        Execute.Finalise(currentLogin, i_queryid, Nothing, Nothing, sqex, False)
      Catch ex As Exception
        Execute.Finalise(currentLogin, i_queryid, Nothing, ex, Nothing, False)
      Finally
        ' Set in Finally so that messages received before a failure still reach the result.
        Execute.Information = _infoMessage
        ' Detaches the handler that was attached before the procedure ran.
        If SQLCmd.Connection IsNot Nothing Then RemoveHandler SQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' Runs on success and on failure, so the related caches are cleared whenever the procedure
        ' was attempted.
        CacheExpiry.ExpireProcessRelatedCache()
        If SQLConn IsNot Nothing Then SQLConn.CloseConn()
        SQLConn.Dispose()
      End Try

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Appends each server message on its own line to the current call's builder.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region

End Class
#End Region

End Namespace

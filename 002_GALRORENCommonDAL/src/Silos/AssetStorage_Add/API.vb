' Runs the usp_ProcessAssetStorage_Add stored procedure with the credentials given at construction
' and wraps the outcome in a ProcResult. Execute builds four parameters, opens a connection,
' gathers server info messages through Proc_InfoMessage into a per-call buffer, and reads
' AssetCount back as the result. Failures inside the call, including a failed connection, are
' recorded in the result rather than thrown, and process-related cache is expired after every
' attempt.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetStorage_Add
Public Class API

  Private _appDbCredentials As AppDBCredentials

  Dim _infoMessage As System.Text.StringBuilder

  ''' <summary>
  ''' AssetCount is sent as InputOutput, so the procedure can overwrite it; the value it leaves
  ''' there becomes ReturnValue, and DBNull becomes Nothing.
  ''' </summary>
  Public Function Execute(Optional SalesOrderLineID As Integer? = Nothing,
          Optional AssetCount As Integer? = Nothing,
          Optional StockCageStockLocationName As String = Nothing,
          Optional LocationID As Integer? = Nothing) As ProcResult

    Dim Parameters As New List(Of SqlParameter) 'To define the passed in parameters
    Dim ErrorMessage As String = Nothing
    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
    Try

      Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
      Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetCount", SqlDbType.Int, ParameterDirection.InputOutput, AssetCount))
      Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
      Parameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))

      Dim results As New ProcResult With {
        .ProcName = "usp_ProcessAssetStorage_Add",
        .RootName = "AssetStorage_Add",
        .Parameters = Parameters,
        .ProcType = Enums.ProcType.PROCESS}

      ' The outer Try's Finally hides the hourglass again however the inner block ends, and ?.
      ' skips either call when no handler is set.
      GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection
      Dim cmd As New SqlCommand
      Dim startTicks As Long = Date.Now.Ticks
      ' Replaced on each call, so each result's Information holds only that call's messages.
      _infoMessage = New Text.StringBuilder()
      Try
        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
          ' This throw is caught by the general handler below, so a failed connection comes back
          ' as a finalised result, not an exception.
          Throw New Exception(conn.ConnectionError)
        End If
        cmd.Connection = conn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetStorage_Add) 'Define the command timeout 
        cmd.CommandText = results.ProcName
        cmd.Parameters.AddRange(Parameters.ToArray)
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        If cmd.Parameters("@AssetCount").Value Is DBNull.Value Then
          results.ReturnValue = Nothing
        Else
          results.ReturnValue = DirectCast(cmd.Parameters("@AssetCount").Value, Integer?)
        End If
        If Not GALROREN.Common.Helpers.APSV.IsWeb Then
          'As this is an actual process the web cache expiry must be updated to prevent the web from using cache
          GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17126)
        End If
        results.Finalise(ErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
      Catch ex1 As SqlException
        ' SQL exceptions and other exceptions go into different argument positions of Finalise.
        results.Finalise(ErrorMessage, startTicks, Nothing, Nothing, ex1, False)
      Catch ex As Exception
        results.Finalise(ErrorMessage, startTicks, Nothing, ex, Nothing, False)
      Finally
        results.Information = _infoMessage
        ' cmd.Connection is still Nothing when opening failed, and RemoveHandler would then fail
        ' on it.
        If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        'This also clears cache as well
        CacheExpiry.ExpireProcessRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return results
    Finally : GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke() : End Try
  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

#Region "New"

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Cache Properties"

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

  Friend Property CacheName As String = "AssetStorage_Add"

  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' Only a single match counts, so an ID listed twice reports False, as does an absent one.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

End Class
End Namespace

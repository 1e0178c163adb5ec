' Runs the usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID stored procedure for an
' optional client and reports the outcome through a ProcResult. Execute opens a connection from
' the stored credentials and collects the proc's SQL info messages through Proc_InfoMessage into a
' per-call buffer. Afterwards it expires process-related cache and closes the connection. The DAL
' hourglass callbacks bracket the whole call. CacheItemList and CacheExists offer a lookup of
' cached items by ID.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Generic
Imports System.Linq
Imports GALROREN.Common.DAL.Constants.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_CalcSuggestedServiceContractID
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_CalcSuggestedServiceContractID"

    ''' <summary>
    ''' True only when exactly one item has the ID, so no match and two matches both give False.
    ''' Where scans the whole collection on each read.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
Optional ByVal ClientID As Integer? = Nothing,
Optional ByVal OverrideQueryTimeout As Integer? = Nothing
) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim sqlErrorNumber As String = vbNullString
      ' Set before any work, so the activity time moves on even when the call then fails.
      APSV.LastActivityDateTime = Date.Now

      Try
        '
        ' Param validation, at the moment only checks for NULL on input parameters which do not have a =NULL default value
        ' in the proc as this means they have to be provided sensibly. Perhaps in the future other checks can be added here
        ' like making sure > 0 etc
        '

        Parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

        Dim ProcResult As New Framework.ProcResult
        Dim ProcCallStatsID As Long
        ProcResult.ProcName = "usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID"
        ProcResult.RootName = "SalesOrderLine_CalcSuggestedServiceContractID"
        ProcResult.Parameters = Parameters
        ProcResult.ProcType = ProcType.PROCESS

        APSV.ShowDALHourGlass?.Invoke()

        Dim cn As New Framework.Connection
        Dim cm As New SqlCommand

        ' The tick count of the current time serves as this call's stats ID and is passed to
        ' Finalise in every outcome.
        ProcCallStatsID = DateTime.Now.Ticks

        ' A new buffer is created on each Execute, so Information holds only this call's messages.
        ' Proc_InfoMessage appends to whichever buffer the field holds at that moment.
        _infoMessage = New StringBuilder()
        Try
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          cm.Connection = cn.Conn
          cm.CommandType = CommandType.StoredProcedure
          ' An explicit override wins. Otherwise the timeout configured for this proc in the data
          ' layer is used.
          cm.CommandTimeout = If(OverrideQueryTimeout Is Nothing, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_CalcSuggestedServiceContractID), CType(OverrideQueryTimeout, Integer))
          cm.CommandText = ProcResult.ProcName
          cm.Parameters.AddRange(Parameters.ToArray())
          ' Attached before execution so PRINT and low-severity messages raised by the proc reach
          ' the buffer.
          AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cm.ExecuteNonQuery()

          '
          ' CachePolicy
          '
          If Not APSV.IsWeb Then
            APSV.DataLayer.DBWebCacheExpiry.Save(20272)
          End If

          ' Success, SQL errors and other exceptions each reach Finalise, with the exception in a
          ' different argument slot. Failures of the proc call are therefore reported through
          ' ProcResult rather than thrown.
          ProcResult.Finalise(sqlErrorNumber, ProcCallStatsID, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ProcResult.Finalise(sqlErrorNumber, ProcCallStatsID, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ProcResult.Finalise(sqlErrorNumber, ProcCallStatsID, Nothing, ex, Nothing, False)
        Finally
          ProcResult.Information = _infoMessage
          If Not cm.Connection Is Nothing Then
            ' Detached so the connection no longer holds a delegate to this API instance or feeds
            ' its buffer.
            RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs whether the proc succeeded or failed.
          Framework.CacheExpiry.ExpireProcessRelatedCache()

          If Not cn Is Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        Return ProcResult

      Finally
        ' Pairs with the ShowDALHourGlass call, so the hourglass is hidden even when setup or
        ' cleanup throws.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace

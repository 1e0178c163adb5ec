' Runs the usp_ProcessSalesOrderLine_CalcTotals stored procedure with optional inputs and returns
' a ProcResult describing the run. Execute builds the input parameters and opens a connection from
' the stored credentials. Server info messages are collected through Proc_InfoMessage into the
' shared _infoMessage builder. SQL and general exceptions are recorded on the result through
' Finalise rather than rethrown. After every attempt, process-related cache is expired, and the
' hourglass show and hide callbacks bracket the whole call.
Imports GALROREN.Common.DAL.Framework.Connection
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.CustomExceptions
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports Microsoft.Data.SqlClient
Imports System.Text
Namespace Silos.SalesOrderLine_CalcTotals
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_CalcTotals"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so zero or duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' IsOvernight and IsUpdated are plain Booleans, so Nothing means False and a bit value is
    ''' always sent, while the nullable Integers can pass Nothing on to CreateParameter.
    ''' </summary>
    Public Function Execute(Optional SalesOrderLineID As Integer? = Nothing, Optional IsOvernight As Boolean = Nothing, Optional DispatchOrderID As Integer? = Nothing, Optional AssetID As Integer? = Nothing, Optional IsUpdated As Boolean = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
        Dim params As New List(Of SqlParameter)()
        Dim cacheIDs As String = Nothing
        Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            params.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
            params.Add(CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
            params.Add(CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
            params.Add(CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
            params.Add(CreateParameter("IsUpdated", SqlDbType.Bit, ParameterDirection.Input, IsUpdated))
            params.Add(CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Dim procResult = New ProcResult() With {
                .ProcName = "usp_ProcessSalesOrderLine_CalcTotals",
                .RootName = "SalesOrderLine_CalcTotals",
                .Parameters = params,
                .ProcType = ProcType.PROCESS
            }
            Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim cnxn = New Framework.Connection()
            Dim cmd = New SqlCommand()
            Dim StartedExecution As Long = DateTime.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                ' A failed open throws with the connection's error text, which the inner Catch
                ' turns into a finalised failure result instead of leaving Execute.
                If Not cnxn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnxn.ConnectionError)
                cmd.Connection = cnxn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' A supplied OverrideQueryTimeout is used as is, even 0, in place of the
                ' per-procedure timeout that DataLayer looks up.
                cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.GetValueOrDefault(), Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_CalcTotals))
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(params.ToArray())
                ' Attached before execution so messages raised during ExecuteNonQuery reach
                ' _infoMessage, and removed in Finally so the connection keeps no reference to
                ' this instance.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                ' Reached only when ExecuteNonQuery succeeds, because an exception jumps straight
                ' to a Catch.
                If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16336)
                ' cacheIDs stays Nothing on every path, since this procedure returns no cached
                ' rows.
                procResult.Finalise(cacheIDs, StartedExecution, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                procResult.Finalise(cacheIDs, StartedExecution, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                procResult.Finalise(cacheIDs, StartedExecution, Nothing, ex, Nothing, False)
            Finally
                ' Set on success and failure alike, so messages received before an error are still
                ' returned.
                procResult.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If cnxn IsNot Nothing Then cnxn.CloseConn()
                cnxn.Dispose()
            End Try
            Return procResult
        Finally
            ' The outer Finally hides the hourglass even when parameter building throws before the
            ' connection is opened.
            Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

' Runs the stored procedure usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals as a process call
' and reports the outcome in a ProcResult instead of throwing. Execute builds the two input
' parameters, opens a connection from the stored credentials and runs the procedure without
' reading results. While it runs, Proc_InfoMessage collects server info messages into a per-call
' buffer that becomes ProcResult.Information. Finally blocks detach the handler, expire
' process-related cache, close the connection and hide the hourglass. CacheItemList and
' CacheExists look up cached items by ID.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_AssetServiceItemCalcTotals


    Partial Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SalesOrderLine_AssetServiceItemCalcTotals"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID, so both no match and a duplicate ID
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Connection failures, SQL errors and other exceptions in the inner block are recorded in
        ''' the returned ProcResult, so callers must check it rather than catch.
        ''' </summary>
        Public Function Execute(Optional IsOvernight As Boolean = Nothing, Optional SalesOrderLineID As Nullable(Of Integer) = Nothing, Optional OverrideQueryTimeout As Nullable(Of Integer) = Nothing) As ProcResult
            Dim procParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim identVal As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                procParams.Add(Helpers.ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
                Dim procResult As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals", .RootName = "SalesOrderLine_AssetServiceItemCalcTotals", .Parameters = procParams, .ProcType = Constants.Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Framework.Connection
                Dim sqlComm As New Microsoft.Data.SqlClient.SqlCommand
                Dim startTime = Date.Now.Ticks
                ' Recreated on each call before the handler is attached, so messages from an
                ' earlier call are not carried into this result.
                _infoMessage = New System.Text.StringBuilder
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    sqlComm.Connection = conn.Conn
                    sqlComm.CommandType = CommandType.StoredProcedure
                    ' A supplied override wins, for example OverrideQueryTimeout = 120 gives 120
                    ' seconds; otherwise the per-procedure timeout from the data layer applies.
                    sqlComm.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.GetValueOrDefault(), APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_AssetServiceItemCalcTotals))
                    sqlComm.CommandText = procResult.ProcName
                    sqlComm.Parameters.AddRange(procParams.ToArray)
                    AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlComm.ExecuteNonQuery()
                    ' The web cache expiry is saved only outside web hosting, and only after the
                    ' procedure ran without throwing.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(21940)
                    End If
                    procResult.Finalise(identVal, startTime, Nothing, Nothing, Nothing, False)
                Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors and other exceptions go into separate Finalise arguments, so the
                    ' result can tell them apart.
                    procResult.Finalise(identVal, startTime, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(identVal, startTime, Nothing, ex, Nothing, False)
                Finally
                    procResult.Information = _infoMessage
                    If sqlComm.Connection IsNot Nothing Then
                        ' Detaching stops this instance from receiving messages raised later on
                        ' the same connection object.
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                ' The outer Finally hides the hourglass even when building parameters or the
                ' result throws before the inner Try.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            ' Each server info message becomes one line of the buffer.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

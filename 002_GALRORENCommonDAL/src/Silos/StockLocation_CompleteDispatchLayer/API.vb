' Runs one stored procedure that completes, or with Undo reverses, a dispatch layer for a stock
' location, and reports the outcome as a ProcResult. Execute builds the typed parameters, opens a
' connection from the credentials given to the constructor, runs the procedure and gathers any
' server info messages through Proc_InfoMessage into the shared _infoMessage buffer. Failures are
' recorded in the result rather than thrown. Related cache is expired and the connection closed on
' every path.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.DAL.Helpers.MessageHelper
Imports System.Collections.Concurrent

Namespace Silos.StockLocation_CompleteDispatchLayer
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared between Execute and Proc_InfoMessage; Execute recreates it on each call, so
    ''' Information holds only that call's messages.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_CompleteDispatchLayer"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has the id; none or duplicates both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function Execute(
                           Optional Undo As Boolean = False,
                           Optional DispatchLayerStockLocationID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim mErrorMessage As String = Nothing
        Dim procResult As ProcResult

        ' Recorded before any work, so it is updated even when the call fails.
        APSV.LastActivityDateTime = DateTime.Now

        Try

            parameters.Add(
                CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
            parameters.Add(
                CreateParameter("DispatchLayerStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLayerStockLocationID))

            procResult = New ProcResult With {
        .ProcName = "usp_ProcessStockLocation_CompleteDispatchLayer",
        .RootName = "StockLocation_CompleteDispatchLayer",
        .Parameters = parameters,
        .ProcType = ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim DALConnection As New Connection

            Dim SQLCommand As New SqlCommand

            Dim lExecutionStartTicks = Date.Now.Ticks
            _infoMessage = New StringBuilder
            ' Exceptions from opening the connection land in these handlers too, so callers check
            ' the returned ProcResult instead of catching.
            Try
                If Not DALConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(DALConnection.ConnectionError)
                End If

                SQLCommand.Connection = DALConnection.Conn
                SQLCommand.CommandType = CommandType.StoredProcedure
                SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_CompleteDispatchLayer)
                SQLCommand.CommandText = procResult.ProcName
                SQLCommand.Parameters.AddRange(parameters.ToArray)

                ' Attached before execution so messages raised while the procedure runs are
                ' appended to _infoMessage.
                AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                SQLCommand.ExecuteNonQuery()

                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20623)

                procResult.Finalise(mErrorMessage, lExecutionStartTicks)

            Catch ex As SqlException
                ' SqlException goes in a separate Finalise argument from other exceptions, keeping
                ' database errors apart from general ones.
                procResult.Finalise(mErrorMessage, lExecutionStartTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(mErrorMessage, lExecutionStartTicks, , ex)
            Finally
                procResult.Information = _infoMessage
                ' Connection stays Nothing when opening failed before it was assigned, so the
                ' handler is removed only if it could have been added.
                If SQLCommand.Connection IsNot Nothing Then
                    RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs after success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()

                If DALConnection IsNot Nothing Then DALConnection.CloseConn()
                DALConnection.Dispose()

            End Try

        Finally
            ' The outer Finally hides the hourglass even if the inner Finally throws.
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return procResult

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        Me._infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

' Runs the usp_ProcessCalcStockLocation_StockAnalysisRefresh stored procedure with no parameters
' and returns a ProcResult. Execute connects with the stored credentials and routes the
' connection's InfoMessage events to Proc_InfoMessage, which gathers server messages in a
' StringBuilder. It then runs the proc and records success or the caught exception through
' Finalise. In every case the messages are attached, the handler is detached and CacheExpiry
' empties the CalcStockLocation_StockAnalysis cache list, so cached analysis rows are not served
' after the process ran.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.CalcStockLocation_StockAnalysisRefresh
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "CalcStockLocation_StockAnalysisRefresh"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

        Get

            Return (From item As Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1

        End Get
    End Property

    Private _infoMessage As System.Text.StringBuilder

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A supplied OverrideQueryTimeout wins over the configured per-proc timeout. For example
    ''' Execute(600) allows 600 seconds, and Execute() uses GetQueryTimeout.
    ''' </summary>
    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult

        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try

            Dim ProcResult As New ProcResult With {.ProcName = "usp_ProcessCalcStockLocation_StockAnalysisRefresh",
                                                   .RootName = "CalcStockLocation_StockAnalysisRefresh",
                                                   .Parameters = params,
                                                   .ProcType = Enums.ProcType.PROCESS}

            If GALROREN.Common.Helpers.APSV.ShowDALHourGlass IsNot Nothing Then
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()
            End If

            Dim d As New Connection
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            Dim StartMs As Long = DateTime.Now.Ticks

            ' Created before the Try, so the Finally block always has a builder to attach, even if
            ' opening the connection fails.
            _infoMessage = New System.Text.StringBuilder

            Try

                If d.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then

                    Throw New System.Exception(d.ConnectionError)
                End If

                cmd.Connection = d.Conn
                cmd.CommandType = System.Data.CommandType.StoredProcedure
                cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCalcStockLocation_StockAnalysisRefresh))
                cmd.CommandText = ProcResult.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' Attached only once the connection exists, and left attached until Finally so
                ' messages from the whole run are gathered.
                AddHandler cmd.Connection.InfoMessage, New Microsoft.Data.SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                cmd.ExecuteNonQuery()

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, Nothing, Nothing, False)

            Catch sexc As Microsoft.Data.SqlClient.SqlException

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, Nothing, sexc, False)

            Catch ex As Exception

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, ex, Nothing, False)

            Finally

                ' Attached in Finally so the caller sees the messages whether the run succeeded or
                ' failed.
                ProcResult.Information = _infoMessage

                ' Skipped when the open failed, because Connection was never assigned and no
                ' handler was added.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs whatever the result, so a failed process still clears the related cache.
                CacheExpiry.ExpireProcessRelatedCache()

                If d IsNot Nothing Then d.CloseConn()
                d.Dispose()
            End Try

            Return ProcResult

        Finally

            If GALROREN.Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
                GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Each message becomes one line in the builder.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub


End Class

Public Class CacheExpiry

    ''' <summary>
    ''' Clears the cache list held by APSV.DataLayer.CalcStockLocation_StockAnalysis, so no cached
    ''' item is left for its next read.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        GALROREN.Common.Helpers.APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()

    End Sub

End Class

End Namespace

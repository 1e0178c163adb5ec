' Runs the usp_ProcessCalcInStockAsset_Refresh stored procedure with no parameters and reports the
' outcome as a ProcResult. Execute opens a connection from the stored credentials and subscribes
' Proc_InfoMessage to its InfoMessage event, so server messages collect in a StringBuilder. It
' then runs the command and finalises the result with any SQL or general exception. Whatever the
' outcome, the messages are attached, the handler is removed and CacheExpiry clears the
' CalcInStockAsset cache list.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Namespace Silos.CalcInStockAsset_Refresh
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "CalcInStockAsset_Refresh"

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
    ''' When given, OverrideQueryTimeout replaces the configured timeout in seconds. Execute(300)
    ''' waits up to 300 seconds, while Execute() uses the value from GetQueryTimeout.
    ''' </summary>
    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult

        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try

            Dim ProcResult As New ProcResult With {.ProcName = "usp_ProcessCalcInStockAsset_Refresh",
                                                   .RootName = "CalcInStockAsset_Refresh",
                                                   .Parameters = params,
                                                   .ProcType = Enums.ProcType.PROCESS}

            If GALROREN.Common.Helpers.APSV.ShowDALHourGlass IsNot Nothing Then
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()
            End If

            Dim d As New Connection
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
            Dim StartMs As Long = DateTime.Now.Ticks

            Try

                ' A new builder on each call keeps messages from earlier runs out of this result.
                _infoMessage = New System.Text.StringBuilder

                If d.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then

                    Throw New System.Exception(d.ConnectionError)
                End If

                cmd.Connection = d.Conn
                cmd.CommandType = System.Data.CommandType.StoredProcedure
                cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessCalcInStockAsset_Refresh))
                cmd.CommandText = ProcResult.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' Subscribed only after a successful open, so that server messages such as PRINT
                ' output are captured while ExecuteNonQuery runs.
                AddHandler cmd.Connection.InfoMessage, New Microsoft.Data.SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                cmd.ExecuteNonQuery()

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, Nothing, Nothing, False)

            Catch sexc As Microsoft.Data.SqlClient.SqlException

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, Nothing, sexc, False)

            Catch ex As Exception

                ProcResult.Finalise(ErrorMsg, StartMs, Nothing, ex, Nothing, False)

            Finally

                ' Set in Finally, so the messages are returned on failure as well as success.
                ProcResult.Information = _infoMessage

                ' Connection is Nothing when OpenConn failed before it was assigned, and then
                ' there is no handler to remove.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' The cache is cleared even when the process failed.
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
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub


End Class

Public Class CacheExpiry

    ''' <summary>
    ''' Empties the cache list held by APSV.DataLayer.CalcInStockAsset, so its next read finds no
    ''' cached item.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        GALROREN.Common.Helpers.APSV.DataLayer.CalcInStockAsset.CacheItemList.Clear()

    End Sub

End Class

End Namespace

' Runs the overnight two-factor device procedure with no parameters. While it runs, server info
' messages are collected into the result's Information. Afterwards the procedure empties the
' TwoFactorDevice cache so later Get calls re-query. Execute and the handler share _infoMessage:
' Execute replaces it for each call, attaches the handler to the connection for the duration of
' the command, and detaches it in Finally.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.TwoFactorDevice_Overnight


Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "TwoFactorDevice_Overnight"

    ' This routine is used by other API's to determine if the cache is available for use.
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item)
                                            Return item.CacheItemID = id
                                        End Function).Count = 1)
        End Get
    End Property

    Public Function Execute() As Framework.ProcResult
        ' Left empty because the procedure takes no arguments. It is still recorded on the result.
        Dim parameters As New List(Of SqlParameter)

        Dim proc As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now()
        Try
            Dim procResult As New Framework.ProcResult With
            {
                .ProcName = "usp_System_ProcessTwoFactorDevice_Overnight",
                .RootName = "TwoFactorDevice_Overnight",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }
            APSV.ShowDALHourGlass?.Invoke()

            Dim cn As New Framework.Connection
            Dim cm As New SqlCommand
            Dim startTicks As Long = DateTime.Now().Ticks

            ' A new builder for each call, so messages from an earlier run are not carried over.
            _infoMessage = New StringBuilder
            Try

                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                cm.Connection = cn.Conn
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessTwoFactorDevice_Overnight)
                cm.CommandText = procResult.ProcName

                cm.Parameters.AddRange(parameters.ToArray)

                ' Collects messages the server sends during ExecuteNonQuery, such as PRINT output.
                AddHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cm.ExecuteNonQuery()

                procResult.Finalise(proc, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                procResult.Finalise(proc, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(proc, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Set even on failure, holding whatever messages arrived before the error.
                procResult.Information = _infoMessage

                If cm.Connection IsNot Nothing Then RemoveHandler cm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Inside Finally, so the cache is cleared even when the procedure fails.
                CacheExpiry.ExpireProcessRelatedCache()
                cn?.CloseConn()
                cn.Dispose()
            End Try

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private _infoMessage As StringBuilder
    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace

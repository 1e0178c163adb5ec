' Runs a parameterless process stored procedure and returns a ProcResult holding its outcome and
' any server info messages. Execute resets the message buffer, opens a connection and hooks the
' connection's InfoMessage event to Proc_InfoMessage before running the command. Outside web mode
' it also saves a web cache expiry entry. Its Finally block always attaches the collected
' messages, unhooks the handler, expires process-related cache and closes the connection.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Config_IsSecurityRefresh
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage while the command
        ''' runs.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_IsSecurityRefresh"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function Execute() As ProcResult
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)
            Dim CompositeUserName As String = Nothing

            ' Activity time is recorded before any database work, so failed calls also count.
            APSV.LastActivityDateTime = Date.Now

            Try
                ' The empty SQLParameters list is attached to the result and also added to the
                ' command.
                Dim [Return] = New ProcResult With {.ProcName = "usp_ProcessConfig_IsSecurityRefresh", .RootName = "Config_IsSecurityRefresh", .Parameters = SQLParameters, .ProcType = Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim Conn As New Connection
                Dim Cmd As New SqlClient.SqlCommand
                Dim ConnCacheItemID As Long = Date.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                    Cmd.Connection = Conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessConfig_IsSecurityRefresh)
                    Cmd.CommandText = [Return].ProcName
                    Cmd.Parameters.AddRange(SQLParameters.ToArray)
                    ' Attached before execution so that server messages sent during the call are
                    ' captured; it is removed in Finally.
                    AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    Cmd.ExecuteNonQuery()
                    ' Only non-web callers save this cache expiry entry after a successful run.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21278)
                    [Return].Finalise(CompositeUserName, ConnCacheItemID, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    [Return].Finalise(CompositeUserName, ConnCacheItemID, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    [Return].Finalise(CompositeUserName, ConnCacheItemID, Nothing, ex, Nothing, False)
                Finally
                    ' Set on every path, so messages received before a failure are still returned.
                    [Return].Information = _infoMessage
                    If Cmd.Connection IsNot Nothing Then RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try
                Return [Return]
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
        ''' <summary>
        ''' Appends each server message as its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class

End Namespace

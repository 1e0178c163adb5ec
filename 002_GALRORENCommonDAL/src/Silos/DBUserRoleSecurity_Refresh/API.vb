' Runs the stored procedure that refreshes user-role security, with no parameters. Server info
' messages raised during the call are captured and returned with the result. Afterwards, the
' caches that depend on permissions are cleared. The InfoMessage handler is attached only for the
' duration of the call, and the collected text goes into the result even when the call fails.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.DBUserRoleSecurity_Refresh
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared across calls on this instance. It is recreated at the start of each Execute and
    ''' filled by Proc_InfoMessage while the procedure runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRoleSecurity_Refresh"

    ''' <summary>
    ''' True when exactly one cached item carries this CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As ProcResult
        Dim cacheSW As Long
        Dim callStack As String = Nothing

        Dim args = New List(Of SqlClient.SqlParameter)

        APSV.LastActivityDateTime = Date.Now

        Try

            Dim r As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUserRoleSecurity_Refresh",
                                          .RootName = "DBUserRoleSecurity_Refresh",
                                          .Parameters = args,
                                          .ProcType = Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke

            Dim conn As New Framework.Connection
            Dim comm As New SqlClient.SqlCommand
            cacheSW = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                comm.Connection = conn.Conn
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUserRoleSecurity_Refresh)
                comm.CommandText = r.ProcName
                comm.Parameters.AddRange(args.ToArray)

                ' Server messages that are not errors arrive through this event rather than as
                ' results, so they are collected in _infoMessage.
                AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                comm.ExecuteNonQuery()

                ' Outside the web context, this records a cache expiry through DBWebCacheExpiry
                ' with a fixed number.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(18256)

                r.Finalise(callStack, cacheSW)
            Catch sqlex As SqlClient.SqlException
                r.Finalise(callStack, cacheSW, , , sqlex)
            Catch ex As Exception
                r.Finalise(callStack, cacheSW, , ex)
            Finally
                ' Set in Finally so that messages gathered before a failure still reach the
                ' caller.
                r.Information = _infoMessage
                ' comm.Connection is still Nothing if OpenConn failed before it was assigned,
                ' hence the check before the handler is removed.
                If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return r

        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line; it relies on Execute having created
    ''' _infoMessage first.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub


End Class
End Namespace

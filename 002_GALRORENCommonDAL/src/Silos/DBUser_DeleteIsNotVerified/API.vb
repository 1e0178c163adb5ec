' Runs the usp_Permissions_ProcessDBUser_DeleteIsNotVerified stored procedure with no parameters
' and reports the outcome as a ProcResult instead of throwing. Execute opens a connection and
' collects server info messages through Proc_InfoMessage into a buffer reset for each call. After
' a successful run outside the web it saves a web cache expiry. Whatever the outcome, it attaches
' the messages, detaches the handler, expires process-related cache and closes the connection.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUser_DeleteIsNotVerified
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_DeleteIsNotVerified"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' When OverrideQueryTimeout is given, it replaces the configured timeout for this run only.
    ''' </summary>
    Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
        Dim procRes As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim profilerTreeParentProcRunId As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            procRes = New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_DeleteIsNotVerified",
                .RootName = "DBUser_DeleteIsNotVerified",
                .Parameters = sqlParameters,
                .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim dbConnection As New Connection
            Dim sqlCmd As New SqlCommand
            Dim tmrStart As Long = Date.Now.Ticks
            ' The buffer is reset here so messages from earlier runs are not attached to this
            ' result.
            _infoMessage = New Text.StringBuilder
            Try
                If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                sqlCmd.Connection = dbConnection.Conn
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_DeleteIsNotVerified))
                sqlCmd.CommandText = procRes.ProcName
                sqlCmd.Parameters.AddRange(sqlParameters.ToArray)

                ' The handler is detached in Finally so it does not outlive this call.
                AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                sqlCmd.ExecuteNonQuery()

                'Expire any web caches
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21267)

                procRes.Finalise(profilerTreeParentProcRunId, tmrStart)

            Catch sqlExc As SqlException
                ' SQL and general errors are stored on the result through Finalise rather than
                ' rethrown.
                procRes.Finalise(profilerTreeParentProcRunId, tmrStart, , , sqlExc)
            Catch exc As Exception
                procRes.Finalise(profilerTreeParentProcRunId, tmrStart, , exc)
            Finally
                procRes.Information = _infoMessage
                If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Process-related cache is expired after success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()
                If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                dbConnection.Dispose()
            End Try

            Return procRes

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

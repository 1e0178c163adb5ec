' Runs one stored procedure that processes a forced log-out for a database user and reports the
' outcome as a ProcResult. Execute builds three input parameters and opens a connection with the
' credentials passed to the constructor. It runs the procedure without reading rows and collects
' server info messages through Proc_InfoMessage into a buffer that is attached to the result.
' Errors during execution are passed to Finalise instead of being thrown.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Silos.DBWebCacheExpiry

Namespace Silos.DBUser_ForcedLogOutDateTime
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Info Message Handling Functionality"
    ''' <summary>
    ''' Replaced at the start of each Execute call, so it holds only the messages from the latest
    ''' call.
    ''' </summary>
    Dim _infoMessage As Text.StringBuilder
#End Region

#Region " Caching"
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DBUser_ForcedLogOutDateTime"
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            ' True only when exactly one cached item has this id; no match or duplicate matches
            ' both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional LogOutNotes As String = Nothing, Optional UserRoleID As Integer? = Nothing) As ProcResult
        Dim result As ProcResult
        Dim params As New Generic.List(Of SqlParameter)
        Dim paramError As String = Nothing
        Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try
            params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
            params.Add(Helpers.ParameterHelper.CreateParameter("LogOutNotes", SqlDbType.VarChar, ParameterDirection.Input, LogOutNotes))
            params.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            result = New ProcResult With {
                .ProcName = "usp_Permissions_ProcessDBUser_ForcedLogOutDateTime",
                .RootName = "DBUser_ForcedLogOutDateTime",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.PROCESS
                }
            ' Invoked only if a handler is set; the outer Finally hides it again even when
            ' execution fails.
            Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            ' Passed to every Finalise call below, whichever path the call takes.
            Dim startTicks As Int64 = DateTime.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open is turned into an exception so that the general Catch records the
                ' connection error in the result.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_ForcedLogOutDateTime)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)
                ' Attached before execution so that messages raised while the procedure runs reach
                ' the buffer; it is detached again in Finally.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(18247)
                result.Finalise(paramError, startTicks, Nothing, Nothing, Nothing)
            Catch sqlEx As SqlException
                ' This Catch must stay ahead of the general one, because SqlException derives from
                ' Exception and would otherwise never reach this branch.
                result.Finalise(paramError, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                result.Finalise(paramError, startTicks, Nothing, ex)
            Finally
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs on success and failure alike, after the handler is detached and before the
                ' connection closes.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try
        Finally
            Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
        ' An exception thrown while building parameters has no Catch here, so it propagates after
        ' the hourglass is hidden.
        Return result
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub


End Class
End Namespace

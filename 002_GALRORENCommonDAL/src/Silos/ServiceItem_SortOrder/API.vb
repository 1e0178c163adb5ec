' Wraps two stored procedures for service item sort order: Save writes one item's sort order and
' returns its ID, and Execute runs the processing procedure for an optional service contract. Both
' methods follow the same path. They build SQL parameters, open a connection with the stored
' credentials and run the command. They then record the outcome on a ProcResult through Finalise,
' and in their Finally blocks they clear the related caches in CacheExpiry. Execute also collects
' the server's informational messages into a per-instance buffer that is replaced on each call and
' copied onto the result.
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.ServiceItem_SortOrder
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Created fresh by each Execute call and filled by Proc_InfoMessage while the command runs.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "ServiceItem_SortOrder"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both zero matches and two or more
    ''' matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Runs the save procedure and returns a ProcResult whose ReturnValue is the ID the procedure
    ''' writes back. Failures are recorded on the result instead of being thrown.
    ''' </summary>
    Public Function Save(ServiceItemID As System.Nullable(Of Integer), SortOrder As System.Nullable(Of Integer)) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim listOfS3Keys As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' ServiceItemID is InputOutput so the procedure can pass back the ID it saved, which
            ' is read after execution.
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceItemID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceItemID))
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))
            Dim procRes As New ProcResult With {.ProcName = "usp_SaveServiceItem_SortOrder", .RootName = "ServiceItem_SortOrder", .Parameters = sqlParameters, .ProcType = ProcType.SAVE}
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim command As SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks
            Try
                ' A failed open is raised as an ordinary exception carrying the connection's error
                ' text, so it reaches the general Catch below.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceItem_SortOrder), .CommandText = procRes.ProcName}
                command.Parameters.AddRange(sqlParameters.ToArray)
                command.ExecuteNonQuery()
                ' A null output ID is treated as a failure and routed through the general Catch,
                ' so ReturnValue is left unset.
                If command.Parameters("@ServiceItemID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ServiceItemID")
                procRes.ReturnValue = command.Parameters("@ServiceItemID").Value
                ' The web cache expiry is recorded through the data layer only when not running in
                ' web mode.
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(18720)
                procRes.Finalise(listOfS3Keys, startTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                procRes.Finalise(listOfS3Keys, startTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procRes.Finalise(listOfS3Keys, startTime, Nothing, ex, Nothing, False)
            Finally
                ' The related caches are cleared whether the save succeeded or failed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return procRes
        Finally
            ' The outer Finally hides the hourglass even if building the parameters throws before
            ' it was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Runs the processing procedure, optionally limited to one service contract, and returns a
    ''' ProcResult whose Information holds any server messages.
    ''' </summary>
    Public Function Execute(Optional ByVal ServiceContractID As System.Nullable(Of Integer) = Nothing) As ProcResult
        Dim sqlParameters As New List(Of SqlParameter)
        Dim listOfS3Keys As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            sqlParameters.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            Dim procRes As New ProcResult With {.ProcName = "usp_ProcessServiceItem_SortOrder", .RootName = "ServiceItem_SortOrder", .Parameters = sqlParameters, .ProcType = ProcType.PROCESS}
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim command As New SqlCommand
            Dim startTime As Long = DateTime.Now.Ticks
            ' The buffer is replaced before the connection opens, so messages from an earlier call
            ' never carry over.
            _infoMessage = New StringBuilder
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                command.Connection = conn.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessServiceItem_SortOrder)
                command.CommandText = procRes.ProcName
                command.Parameters.AddRange(sqlParameters.ToArray)
                ' The handler is attached before execution so the server's informational messages
                ' arrive in _infoMessage while the procedure runs.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()
                If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16303)
                procRes.Finalise(listOfS3Keys, startTime, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                procRes.Finalise(listOfS3Keys, startTime, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procRes.Finalise(listOfS3Keys, startTime, Nothing, ex, Nothing, False)
            Finally
                ' Information is set in Finally, so messages gathered before a failure are still
                ' returned.
                procRes.Information = _infoMessage
                ' The handler is removed only if a connection was assigned, because a failed open
                ' leaves command.Connection as Nothing.
                If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return procRes
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line to the current call's buffer.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace

' Runs the usp_ProcessRepatAssetAction_Commit stored procedure for an optional RepatAssetActionID
' and reports the outcome as a ProcResult. Execute opens a connection with the credentials given
' to the constructor. While the procedure runs, Proc_InfoMessage collects the server's info
' messages into _infoMessage. The result is finalised on success, on a SqlException and on any
' other exception. In every case it then clears process-related caches and closes the connection.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.DAL.Silos.RepatAssetAction
Imports GALROREN.Common.DAL.Silos.RepatAssetAction_Commit
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.RepatAssetAction_Commit
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "RepatAssetAction_Commit"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. No match and duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Exceptions raised inside the inner Try, including a failed open, are not rethrown. They are
    ''' passed to Finalise and the ProcResult is returned.
    ''' </summary>
    Public Function Execute(Optional RepatAssetActionID As Integer? = Nothing) As ProcResult
        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim errID As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            SQLParameters.Add(CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))
            Dim procResult As New GALROREN.Common.DAL.Framework.ProcResult With {
            .ProcName = "usp_ProcessRepatAssetAction_Commit",
            .RootName = "RepatAssetAction_Commit",
            .Parameters = SQLParameters,
            .ProcType = Constants.Enums.ProcType.PROCESS
            }
            ' The hourglass shown here is hidden in the outer Finally, so it is hidden even if
            ' Execute throws.
            APSV.ShowDALHourGlass?.Invoke()
            Dim dalReturn As New Connection
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            _infoMessage = New Text.StringBuilder
            Try
                ' OpenConn reports failure through its return value. Throwing here sends that
                ' failure through the same Finalise path as other errors.
                If Not dalReturn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dalReturn.ConnectionError)
                End If
                sqlCmd.Connection = dalReturn.Conn
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessRepatAssetAction_Commit)
                sqlCmd.CommandText = procResult.ProcName
                sqlCmd.Parameters.AddRange(SQLParameters.ToArray)
                ' The handler is attached before the procedure runs so that its info messages are
                ' captured. It is removed in Finally.
                AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sqlCmd.ExecuteNonQuery()
                ' Only the non-web path records a web cache expiry.
                If Not APSV.IsWeb Then
                    APSV.DataLayer.DBWebCacheExpiry.Save(20356)
                End If
                ' Success passes no exceptions. The failure branches below differ only in which
                ' exception argument they fill.
                procResult.Finalise(errID, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                procResult.Finalise(errID, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(errID, startTicks, Nothing, ex, Nothing, False)
            Finally
                procResult.Information = _infoMessage
                ' Connection is still Nothing if the open failed, so the handler is removed only
                ' when it was attached.
                If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Caches are cleared even when the procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If dalReturn IsNot Nothing Then dalReturn.CloseConn()
                dalReturn.Dispose()
            End Try
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each message as its own line to the builder that Execute reset for this call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace

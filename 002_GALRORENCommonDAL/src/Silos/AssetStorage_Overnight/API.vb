' Runs the overnight asset storage process procedure with no parameters on a connection opened for
' the call, and packages the outcome into a ProcResult. Server info messages raised while the
' procedure runs are appended to a StringBuilder by an InfoMessage handler that is attached just
' before execution and removed in the Finally block. Success, SQL errors and other errors all end
' in ProcResult.Finalise instead of escaping. Process-related cache is expired and the connection
' is closed on every path. The DAL hourglass callbacks bracket the whole call.
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework

Namespace Silos.AssetStorage_Overnight
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    'Required for cache management
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "AssetStorage_Overnight"

    ''' <summary>
    ''' This is the default indexer, so api(id) works; it is True only when exactly one cached item
    ''' has this ID, and False for none or duplicates.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    'Constructor takes in credentials (all procs have different constructors)
    Sub New(ByVal appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' With no override, the timeout comes from the data layer's configured value for this
    ''' procedure.
    ''' </summary>
    Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As DAL.Framework.ProcResult
        Dim Parameters As New List(Of SqlClient.SqlParameter)

        Dim reports As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            Dim ProcResult = New DAL.Framework.ProcResult
            ProcResult.ProcName = "usp_ProcessAssetStorage_Overnight"
            ProcResult.RootName = "AssetStorage_Overnight"
            ProcResult.Parameters = Parameters
            ProcResult.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            'Initialise this here, as one connection is required for the entire transaction.
            Dim Conn As New Connection
            Dim Cmd As New SqlClient.SqlCommand
            Dim CurrentTicks As Long = Date.Now.Ticks
            ' A fresh builder per call means Information holds only this run's messages.
            _infoMessage = New StringBuilder
            Try
                ' This exception is caught by the general Catch below, so a failed connection is
                ' reported through ProcResult rather than thrown to the caller.
                If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(Conn.ConnectionError)
                End If

                Cmd.Connection = Conn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandTimeout = If(OverrideQueryTimeout IsNot Nothing, OverrideQueryTimeout, GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessAssetStorage_Overnight))
                Cmd.CommandText = ProcResult.ProcName
                Cmd.Parameters.AddRange(Parameters.ToArray)

                AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Cmd.ExecuteNonQuery()
                ' Non-web hosts also save a fixed code to the web cache expiry store after a
                ' successful run.
                If GALROREN.Common.Helpers.APSV.IsWeb = False Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20651)


                ProcResult.Finalise(reports, CurrentTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlClient.SqlException
                ' SQL errors go in the fifth Finalise argument and other errors in the fourth,
                ' keeping them apart in the result.
                ProcResult.Finalise(reports, CurrentTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                ProcResult.Finalise(reports, CurrentTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success or failure.
                ProcResult.Information = _infoMessage
                If Cmd.Connection IsNot Nothing Then RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If Conn IsNot Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

            Return ProcResult
        Finally
            ' The hourglass is hidden even if building the result throws.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace

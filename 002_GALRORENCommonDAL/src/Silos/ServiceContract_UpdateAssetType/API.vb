' Runs the stored procedure usp_ProcessServiceContract_UpdateAssetType with two optional integer
' inputs and returns a ProcResult describing the outcome, rather than letting errors escape.
' Execute builds the parameters, opens a connection with the credentials given to the constructor,
' and collects server info messages through Proc_InfoMessage into a buffer that is reset on each
' call. It also uses shared APSV state: the last-activity time, the hourglass callbacks, the
' per-procedure query timeout and web cache expiry.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.DAL.Helpers.GeneralHelper
Imports GALROREN.Common.DAL.Helpers.Constants.Constants

Namespace Silos.ServiceContract_UpdateAssetType
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServiceContract_UpdateAssetType"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so two items with the same
                ' id also give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional AssetTypeID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim resultFilterDescription As String = Nothing

            APSV.LastActivityDateTime = Now

            Try
                params.Add(CreateParameter("AssetTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, AssetTypeID))
                params.Add(CreateParameter("ServiceContractID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ServiceContractID))

                Dim procResult As New ProcResult
                procResult.ProcName = "usp_ProcessServiceContract_UpdateAssetType"
                procResult.RootName = "ServiceContract_UpdateAssetType"
                procResult.Parameters = params
                procResult.ProcType = ProcType.PROCESS

                ' The outer Finally hides this hourglass even when building the parameters throws
                ' before the inner Try is reached.
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim command As New SqlCommand
                Dim dtStart As Long = Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    ' A failed open becomes an exception, so the general Catch records it in the
                    ' result like any other failure.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    command.Connection = conn.Conn
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessServiceContract_UpdateAssetType)
                    command.CommandText = procResult.ProcName
                    command.Parameters.AddRange(params.ToArray)

                    ' The handler is attached before the procedure runs so that messages it prints
                    ' are captured, and it is detached in Finally.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    command.ExecuteNonQuery()

                    ' The cache-expiry save happens only outside the web host, and only after the
                    ' procedure completes without throwing.
                    If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(20132)

                    procResult.Finalise(resultFilterDescription, dtStart, Nothing, Nothing, Nothing, False)

                    Return procResult
                Catch sqlex As SqlException
                    ' SqlExceptions go in the fifth Finalise argument and other exceptions in the
                    ' fourth, so callers can tell them apart.
                    procResult.Finalise(resultFilterDescription, dtStart, Nothing, Nothing, sqlex, False)
                    Return procResult
                Catch ex As Exception
                    procResult.Finalise(resultFilterDescription, dtStart, Nothing, ex, Nothing, False)
                    Return procResult
                Finally
                    ' This runs on success and on failure, so collected messages reach the caller
                    ' either way.
                    procResult.Information = _infoMessage
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Each message is appended on its own line, and the buffer must already exist because
        ''' Execute creates it before attaching this handler.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace

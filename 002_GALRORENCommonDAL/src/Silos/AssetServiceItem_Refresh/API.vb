' Runs the usp_ProcessAssetServiceItem_Refresh stored procedure for its effects and reports the
' outcome as a ProcResult. Execute builds three Int input parameters and opens a connection. It
' listens to the connection's InfoMessage event so server messages gather in _infoMessage, then
' runs the command with ExecuteNonQuery. Whatever the outcome, the Finally block copies those
' messages into the result, detaches the handler, clears the caches of related silos through
' CacheExpiry and closes the connection, so later reads of those silos query the database again.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers

Namespace Silos.AssetServiceItem_Refresh

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute and filled by Proc_InfoMessage. Keeping it as a
        ''' field lets the event handler reach the current call's builder.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "AssetServiceItem_Refresh"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ServiceContractID As Integer? = Nothing, Optional ServiceItemID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing) As ProcResult

            Dim procParams As New List(Of SqlParameter)
            Dim errorText As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try
                procParams.Add(CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
                procParams.Add(CreateParameter("ServiceItemID", SqlDbType.Int, ParameterDirection.Input, ServiceItemID))
                procParams.Add(CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessAssetServiceItem_Refresh",
                    .RootName = "AssetServiceItem_Refresh",
                    .Parameters = procParams,
                    .ProcType = ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                ' Connect to the Db.
                Dim sqlConn As New Connection
                ' Created before the Try so the Finally block can inspect its Connection. When
                ' OpenConn fails, Connection is still Nothing and the RemoveHandler step is
                ' skipped.
                Dim sqlCmd As New SqlCommand
                Dim executionID = Date.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConn.ConnectionError)
                    End If

                    ' Create and prepare an SqlCommand object.

                    sqlCmd.Connection = sqlConn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from per-procedure settings in the data layer, not from
                    ' the connection default.
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAssetServiceItem_Refresh)
                    sqlCmd.CommandText = result.ProcName

                    sqlCmd.Parameters.AddRange(procParams.ToArray)

                    ' The handler is attached to the connection, not the command, so PRINT output
                    ' and low-severity messages raised while the procedure runs land in
                    ' _infoMessage.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCmd.ExecuteNonQuery()

                    ' Skipped when APSV.IsWeb is set. Otherwise DBWebCacheExpiry.Save is called
                    ' with the fixed value shown.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18718)

                    'finalise the app cache output
                    result.Finalise(errorText, executionID, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    result.Finalise(errorText, executionID, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(errorText, executionID, Nothing, ex, Nothing, False)
                Finally
                    ' Set even on failure, so error results still carry any messages the server
                    ' sent before failing.
                    result.Information = _infoMessage
                    If sqlCmd.Connection IsNot Nothing Then
                        ' Detached before the connection closes, so a later use of the same
                        ' connection object does not append to this instance's builder.
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after failures too, so related silos drop their cached reads whether or
                    ' not the procedure changed anything.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If sqlConn IsNot Nothing Then sqlConn.CloseConn()
                    sqlConn.Dispose()
                End Try

                Return result

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try
        End Function

        ''' <summary>
        ''' Appends each server message on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

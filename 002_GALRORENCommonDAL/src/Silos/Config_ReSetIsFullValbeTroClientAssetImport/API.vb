' Runs one stored procedure that takes no parameters, as a process call, and returns a ProcResult
' describing the outcome instead of throwing. Execute opens a connection with the credentials
' stored by the constructor and attaches Proc_InfoMessage so server info messages collect in
' _infoMessage. It then executes the procedure and finalises the result. Cleanup always detaches
' the handler, expires process-related cache and closes the connection. The hourglass show and
' hide callbacks bracket the whole call.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Config_ReSetIsFullValbeTroClientAssetImport

    Public Class API

#Region " Constructors "

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            CacheName = "Config_ReSetIsFullValbeTroClientAssetImport"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Properties "

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As System.Text.StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so a missing id and two
                ' duplicate entries both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Public Functions "


#End Region

#Region " Methods & Functions "

        Public Function Execute(Optional OverrideQueryTimeout? As Integer = Nothing) As ProcResult

            Dim SprocParameters As New List(Of SqlClient.SqlParameter)
            ' Stays Nothing because no parameters are checked, and is handed to Finalise as is.
            Dim paramExceptions As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport",
                    .RootName = "Config_ReSetIsFullValbeTroClientAssetImport",
                    .Parameters = SprocParameters,
                    .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim SQLConn As New GALROREN.Common.DAL.Framework.Connection
                Dim SQLCmd As New SqlClient.SqlCommand
                Dim ProcTicks As Long = Date.Now.Ticks

                ' A new builder for each call keeps messages from an earlier Execute out of this
                ' result.
                _infoMessage = New System.Text.StringBuilder
                Try
                    If Not SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(SQLConn.ConnectionError)
                    End If

                    SQLCmd.Connection = SQLConn.Conn
                    SQLCmd.CommandType = Data.CommandType.StoredProcedure
                    ' An override of 30 sets a 30-second timeout; without one, the configured
                    ' timeout for this procedure is used.
                    SQLCmd.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_System_ProcessConfig_ReSetIsFullValbeTroClientAssetImport))
                    SQLCmd.CommandText = procResult.ProcName
                    SQLCmd.Parameters.AddRange(SprocParameters.ToArray)

                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs are captured.
                    AddHandler SQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    SQLCmd.ExecuteNonQuery()

                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21391)

                    procResult.Finalise(paramExceptions, ProcTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException is caught before the general handler and goes into a different
                    ' Finalise argument, keeping database errors apart from other failures.
                    procResult.Finalise(paramExceptions, ProcTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(paramExceptions, ProcTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally, so messages gathered before a failure still reach the
                    ' caller.
                    procResult.Information = _infoMessage
                    If SQLCmd.Connection IsNot Nothing Then
                        RemoveHandler SQLCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If SQLConn IsNot Nothing Then SQLConn.CloseConn()
                    SQLConn.Dispose()

                End Try

                Return procResult

            Finally
                ' The outer Finally hides the hourglass even if the setup before the inner Try
                ' throws.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Each server message goes on its own line.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace

' Runs the usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID stored procedure for an optional
' asset instance ID and returns a ProcResult with the outcome. Execute opens a connection with the
' credentials stored by the constructor. While the command runs, Proc_InfoMessage collects server
' messages into an instance StringBuilder. On success or failure the result is finalised, the
' handler is detached, process-related cache is expired and the connection is closed. The
' hourglass hide callback runs even if an error occurs before the connection is attempted.
#If Not CACHESERVICE Then
Imports GALROREN.Common.DAL.Framework
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.AssetInstance_UpdateReverseRepairYNAnswerID
    Public Partial Class API

#Region "Fields"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute call and filled by Proc_InfoMessage while the
        ''' procedure runs.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "AssetInstance_UpdateReverseRepairYNAnswerID"

#End Region

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the given ID, so both zero and duplicate
                ' matches give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            ' Save the current application server credentials
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional AssetInstanceID As Integer? = Nothing) As ProcResult

            Dim params As New System.Collections.Generic.List(Of SqlClient.SqlParameter)
            Dim errorMessage As String = Nothing
            ' Stamped before any work, so the activity time updates even when the call later
            ' fails.
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                'Build the parameter list
                params.Add(Helpers.ParameterHelper.CreateParameter("AssetInstanceID", SqlDbType.Int, ParameterDirection.Input, AssetInstanceID))


                ' Execute the Db Proc
                Dim procResult = New ProcResult With {
                    .ProcName = "usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID",
                    .RootName = "AssetInstance_UpdateReverseRepairYNAnswerID",
                    .Parameters = params,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' Null-conditional invoke: the hourglass is shown only if a callback is
                ' registered, and the outer Finally hides it again.
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the start time passed to Finalise counts
                ' connection time too.
                Dim startTicks = DateTime.Now.Ticks

                _infoMessage = New System.Text.StringBuilder
                Try

                    ' A failed open is raised as an exception so the general Catch finalises it
                    ' like any other error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this specific procedure from the data layer.
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAssetInstance_UpdateReverseRepairYNAnswerID)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    ' Attached just before execution so messages the procedure emits (for example
                    ' PRINT output) are captured.
                    AddHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    cmd.ExecuteNonQuery()

                    ' Only non-web hosts save the expiry entry for the fixed key passed here.
                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21949)
                    End If

                    ' Complete the DB Proc transaction as a success, and set everything accordingly
                    procResult.Finalise(errorMessage, startTicks)
                Catch SqlEx As SqlClient.SqlException
                    ' SQL errors go in the SqlException argument of Finalise and other exceptions
                    ' in the earlier argument, so the result can tell them apart.
                    procResult.Finalise(errorMessage, startTicks, Nothing, Nothing, SqlEx)
                Catch ex As Exception
                    procResult.Finalise(errorMessage, startTicks, Nothing, ex)
                Finally
                    ' Set in Finally, so messages emitted before a failure are still returned.
                    procResult.Information = _infoMessage

                    ' Clean up
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching stops later messages on this connection object from being
                        ' appended to this instance's buffer.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'Expire cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                ' Errors inside the inner Try are reported through the returned ProcResult and not
                ' rethrown. Failures earlier in the outer Try, such as building parameters,
                ' propagate to the caller after the hourglass is hidden.
                Return procResult

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Handles the connection's InfoMessage event only while attached by Execute.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Save any DB Proc messages not categorised as errors (such as print statements etc...)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
#End If

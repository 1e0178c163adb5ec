' Runs one stored procedure that processes pending clear-security-refresh requests and returns the
' outcome as a ProcResult. Execute opens a connection with the credentials given to the
' constructor. It subscribes Proc_InfoMessage to the connection so server messages collect in a
' shared StringBuilder, runs the procedure, and records either success or the caught error.
' Cleanup detaches the handler, expires process-related cache and closes the connection. The outer
' Finally hides the busy indicator shown at the start.
Namespace Silos.Config_ClearSecurityRefresh
''' <summary>
''' Helper class for executing stored procedures relating to Config_ClearSecurityRefresh
''' </summary>
    Public Class API

#Region "Base Code For ClearSecurityRefresh functions"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)

        Friend Property CacheName As String = "Config_ClearSecurityRefresh"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this id, so both a missing id and a
                ' duplicated id give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Process all pending Config_ClearSecurityRefresh requests
        ''' </summary>
        Public Function Execute() As Framework.ProcResult
            Dim sqlParams As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim params As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                Dim result As New Framework.ProcResult
                result.ProcName = "usp_Permissions_ProcessConfig_ClearSecurityRefresh"
                result.RootName = "Config_ClearSecurityRefresh"
                result.Parameters = sqlParams
                result.ProcType = DAL.Constants.Enums.ProcType.PROCESS
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim Conn As New Framework.Connection
                Dim sqlCmd As New Microsoft.Data.SqlClient.SqlCommand
                Dim start = DateTime.Now.Ticks

                ' A new builder is made on each call so that Information carries only this run's
                ' messages, and Proc_InfoMessage appends to whichever builder is current.
                _infoMessage = New Text.StringBuilder()
                Try
                    ' A failed open throws into the general Exception catch below, so the error is
                    ' recorded in the result rather than escaping to the caller.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    sqlCmd.Connection = Conn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_Permissions_ProcessConfig_ClearSecurityRefresh)
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(sqlParams.ToArray)

                    ' The handler is attached before execution so that messages raised while the
                    ' procedure runs are captured.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    sqlCmd.ExecuteNonQuery()

                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(16064)
                    End If

                    result.Finalise(params, start, Nothing, Nothing, Nothing, False)
                Catch ex As Microsoft.Data.SqlClient.SqlException
                    result.Finalise(params, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(params, start, Nothing, ex, Nothing, False)
                Finally
                    ' This is set in Finally so that failed runs still report any messages
                    ' gathered before the error.
                    result.Information = _infoMessage
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                End Try

                Return result
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private _infoMessage As Text.StringBuilder

        Private Sub Proc_InfoMessage(ByVal sender As System.Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace

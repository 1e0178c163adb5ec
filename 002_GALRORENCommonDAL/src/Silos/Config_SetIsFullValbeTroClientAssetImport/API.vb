' Runs one parameterless stored procedure and reports the outcome as a ProcResult instead of
' throwing. Execute opens a connection with the credentials given to the constructor and runs the
' command. While it runs, Proc_InfoMessage collects server info messages into a builder shared
' with Execute. Finalise then records the timing and any error. On success or failure,
' process-related cache is expired and the connection closed, and the hour-glass callbacks bracket
' the whole call. The default indexer checks CacheItemList for a cache item id.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Config_SetIsFullValbeTroClientAssetImport

    Public Class API

        ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_SetIsFullValbeTroClientAssetImport"

        ''' <summary>
        ''' Indexer, so an instance can be queried as api(id).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only for exactly one match, so a missing id or a duplicated id both give
                ' False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A non-null override replaces the configured timeout, even a value of zero, which
        ''' SqlCommand treats as no time limit.
        ''' </summary>
        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            ''---------------------------------------------------------------------------------
            'Build parameter list
            Dim params As New List(Of SqlClient.SqlParameter)

            ' Passed unchanged to every Finalise call below.
            Dim returnValue As String = Nothing

            ''---------------------------------------------------------------------------------
            'Bump last activity, for timeout
            APSV.LastActivityDateTime = Date.Now

            ' The outer Finally hides the hour glass even if an exception escapes the inner
            ' handling, for example from creating the Connection.
            Try

                ''---------------------------------------------------------------------------------
                'Create the ProcResult, which will initiate its GUID and creation timestamp
                Dim proc = New ProcResult()
                proc.ProcName = "usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport"
                proc.RootName = "Config_SetIsFullValbeTroClientAssetImport"
                proc.Parameters = params
                proc.ProcType = ProcType.PROCESS

                'Start the hour glass if it is web program
                If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()

                ''---------------------------------------------------------------------------------
                Using conn = New Connection()
                    Dim cmd As New SqlClient.SqlCommand()
                    Dim startTime As Long = Date.Now.Ticks
                    ' A fresh builder per call, so Information holds only this run's messages.
                    _infoMessage = New StringBuilder
                    Try
                        ''---------------------------------------------------------------------------------
                        'Open conn, throw exception if failure
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _
                                             _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        ''---------------------------------------------------------------------------------
                        'Build command
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        ' The configured timeout is looked up by the procedure's enum entry, so it
                        ' must stay in step with ProcName.
                        cmd.CommandTimeout = If(OverrideQueryTimeout IsNot Nothing, OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_SetIsFullValbeTroClientAssetImport)) 'Tailor this value as appropriate
                        cmd.CommandText = proc.ProcName
                        cmd.Parameters.AddRange(params.ToArray)

                        ' Attached after the open and before execution, so PRINT or low-severity
                        ' messages raised by the procedure are captured into _infoMessage.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        ''---------------------------------------------------------------------------------
                        'Execute cmd
                        cmd.ExecuteNonQuery()

                        'Store last update
                        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21392)

                        ''---------------------------------------------------------------------------------
                        proc.Finalise(returnValue, startTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go into a separate Finalise slot from other exceptions.
                        ' Neither is rethrown, so callers must inspect the returned ProcResult.
                        proc.Finalise(returnValue, startTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        proc.Finalise(returnValue, startTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Set in Finally so messages gathered before a failure are still returned.
                        proc.Information = _infoMessage
                        ' Detaching stops the connection holding a reference to this instance. The
                        ' null check covers failures before cmd.Connection was assigned.
                        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        ' Cache is expired even when the procedure failed, since it may have
                        ' partly run.
                        CacheExpiry.ExpireProcessRelatedCache()
                        If conn IsNot Nothing Then conn.CloseConn()
                    End Try
                End Using

                Return proc

            Finally

                'Hide hour glass if it is web program
                If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' Appends each message on its own line, in the order the server sends them.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

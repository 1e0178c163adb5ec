Namespace Silos.Address_DeleteOrphans

    ''' <summary>
    ''' Runs usp_ProcessAddress_DeleteOrphans, gathers the server's info messages, notifies web
    ''' clients when not running on the web, and always clears the related local cache.
    ''' </summary>
    Public Class API

        '.................................................................................
        'internals
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Execute replaces this builder on each call, so it holds only the messages from the most
        ''' recent call.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        '.................................................................................
        'associate the class constructor with the key dependencies
        Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#Region "Execute Procedure"

        ''' <summary>
        ''' When OverrideQueryTimeout is Nothing, the timeout comes from GetQueryTimeout.
        ''' </summary>
        Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

            ' The list stays empty, so the procedure is called with no parameters.
            Dim sqlParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim processName As String = Nothing
            ' The activity time is stamped before any work starts, so a failed call still counts
            ' as activity.
            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            ' The outer Try makes sure the hourglass is hidden even if the result or connection
            ' setup throws.
            Try

                '.................................................................................
                'defines the procedure results
                'note: the root name defines the cache items associated to this method
                'note: core results can be generated using the default but with modified parameters - HOWEVER, if you pass a List of ProcParameters when you create the variable, it will automate some of the Add() To ProcParameters using the naming convention you used for the ProcParameter variables
                Dim result As New Framework.ProcResult With {
                    .ProcName = "usp_ProcessAddress_DeleteOrphans",
                    .RootName = "Address_DeleteOrphans",
                    .Parameters = sqlParameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                'show progress control
                'note: on web this will automatically be converted to a cursor
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim dataConnection As New Framework.Connection
                Dim sqlCommand As New Microsoft.Data.SqlClient.SqlCommand
                ' Taken before connecting, so the elapsed time includes the connect. One tick is
                ' 100 ns, so 10,000,000 ticks is one second.
                Dim startTicks As Long = Date.Now.Ticks
                'stores information (like progress) messages returned by SQL server
                _infoMessage = New Text.StringBuilder

                'Initialise connection
                Try

                    'Connect
                    If Not dataConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A connect failure is raised as a plain Exception, so it reaches the
                        ' general catch, not the SqlException catch.
                        Throw New Exception(dataConnection.ConnectionError)
                    End If

                    'Notes
                    'NB: in version 3.13.1 this was migrated from dataAdapter to SqlCommand in order to cope with multiple result sets, alas DataAdapter cannot cope with multiple so this seemed the best way in the end
                    'NB: tried SqlDataReader but reader cannot send param output values back and also requires connection to remain open while being read, same can be achieved by datatables, but they are faster (due to closing the reader sooner) and cope with output params

                    With sqlCommand
                        .Connection = dataConnection.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' The value is in seconds, where 0 means no limit. The same key 17727 is
                        ' passed to DBWebCacheExpiry.Save below.
                        .CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.Value, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAddress_DeleteOrphans)) 'function defined by the "callingprocesskey" (recipient id, alert id etc.) to help troubleshoot which areas are the worst/slowest and require optimising
                        .CommandText = result.ProcName
                        .Parameters.AddRange(sqlParameters.ToArray)
                    End With

                    'enables us to receive the calculated progress messages back from sql which otherwise are not available during normal operation
                    AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Fetch Data
                    'Notes: This case for executing with no table returned but using parameters or return codes to figure result instead
                    sqlCommand.ExecuteNonQuery()

                    'calls the broadcast function (once replaced on the client side its technically possible to be asynchronous)
                    'note: the stored procedure (above) will update ItemBase.ChangeTracking on all related records, we then tell the clients cache to expire those items (when re-requested they will be automatically retrieved from the database)
                    'note: on the server side this does nothing (intentional)
                    'note: when updating on server side, we do not really want to update when we are completing jobs relating to bulkeditor, the bulkeditor pushes its changes to the server via cache monitor via its export() function - at the end it calls the server with an update signal
                    If Not Common.Helpers.APSV.IsWeb Then
                        ' This runs only when ExecuteNonQuery returns without throwing. A failed
                        ' call does not notify web clients.
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(17727)
                    End If

                    'Finalise Procedure
                    result.Finalise(processName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' A SqlException goes in the fifth argument and any other exception in the
                    ' fourth.
                    result.Finalise(processName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(processName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so that messages received before a failure are still
                    ' returned.
                    result.Information = _infoMessage 'typically used for progress messages from the calling process
                    If sqlCommand.Connection IsNot Nothing Then 'eg its possible for the connection to drop and the member to be disposed or nullified
                        ' Detaching stops later messages on this connection from being appended to
                        ' this instance's builder.
                        RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs whether or not the procedure succeeded, because a failure part-way
                    ' through may already have changed rows.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dataConnection IsNot Nothing Then
                        dataConnection.CloseConn()
                    End If
                    dataConnection.Dispose()
                End Try

                'return the result
                Return result

            Finally

                'hide progress control
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function
        ''' <summary>
        ''' Receives PRINT output and low-severity RAISERROR messages and adds each one on its own
        ''' line.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

#Region "Cache"

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        ''' <summary>
        ''' Matches the RootName set on the procedure result in Execute. Keep the two the same.
        ''' </summary>
        Friend Property CacheName As String = "Address_DeleteOrphans"
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Returns True only when exactly one entry has this ID. No entry, or a duplicate
                ' entry, gives False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

    End Class

End Namespace

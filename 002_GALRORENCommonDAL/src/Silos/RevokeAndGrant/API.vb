Imports GALROREN.Common.Helpers

Namespace Silos.RevokeAndGrant
    ''' <summary>
    ''' Runs one stored procedure, collects the server's informational messages, records the outcome
    ''' in a result object and expires process-related cache.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Set once in the constructor; each Execute call opens its own connection with these
        ''' values.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Created anew at the start of each Execute call and filled by Proc_InfoMessage while the
        ''' handler is attached.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "RevokeAndGrant"

        ''' <summary>Returns True when exactly one cached item has the given ID.</summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Duplicates count against a match: with cached IDs 5, 5 and 7, CacheExists(5) is
                ' False and CacheExists(7) is True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#Region "Constructors and Destructors"
        ''' <summary>Constructor requiring the application's database credentials.</summary>
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Failures are recorded through Finalise in the returned ProcResult rather than thrown to
        ''' the caller.
        ''' </summary>
        Public Function Execute() As Framework.ProcResult
            ' Stays empty and is shared by the result and the command, so the procedure is called
            ' without arguments.
            Dim lsSQLParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim spName As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try
                Dim lrReturn As New Framework.ProcResult With {
                .ProcName = "usp_Permissions_ProcessRevokeAndGrant",
                .RootName = "RevokeAndGrant",
                .Parameters = lsSQLParameters,
                .ProcType = Constants.Enums.ProcType.PROCESS}
                ' The null-conditional call does nothing when no delegate is set; the outer
                ' Finally hides the hourglass again even if an exception occurs.
                APSV.ShowDALHourGlass?.Invoke()

                Dim Conn As New Framework.Connection
                Dim Cmd As New Microsoft.Data.SqlClient.SqlCommand
                ' The start time in ticks is passed to every Finalise call so the run time can be
                ' measured.
                Dim ProcStopWatchTicks As Long = Date.Now.Ticks


                _infoMessage = New Text.StringBuilder
                Try
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a general exception, which the second Catch below
                        ' records.
                        Throw New Exception(Conn.ConnectionError)
                    Else
                        'Prepare command
                        Cmd.Connection = Conn.Conn
                        Cmd.CommandType = CommandType.StoredProcedure
                        Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessRevokeAndGrant)
                        Cmd.CommandText = lrReturn.ProcName
                        Cmd.Parameters.AddRange(lsSQLParameters.ToArray)

                        ' The handler is attached before the procedure runs so that every message
                        ' it prints is captured.
                        AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        'Execute proc
                        Cmd.ExecuteNonQuery()

                        'Run all finalisation tasks and allocate success to property.
                        lrReturn.Finalise(spName, ProcStopWatchTicks)
                    End If

                Catch sex As Microsoft.Data.SqlClient.SqlException
                    ' SqlException has to be caught before the general Exception, otherwise the
                    ' general handler would take it; each type goes to a different Finalise
                    ' argument.
                    lrReturn.Finalise(spName, ProcStopWatchTicks, , , sex)
                Catch ex As Exception
                    lrReturn.Finalise(spName, ProcStopWatchTicks, , ex)
                Finally
                    ' The messages are assigned in Finally so that any messages collected before a
                    ' failure are kept.
                    lrReturn.Information = _infoMessage

                    ' Cmd.Connection is set only after a successful open, so this check skips
                    ' removal when the open failed.
                    If Cmd.Connection IsNot Nothing Then
                        RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on both success and failure.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                End Try

                Return lrReturn
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function


#End Region

#Region "Base Class Methods / Properties"


        Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace

Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchOrder_AvailableToProcess
    ''' <summary>
    ''' Runs usp_ProcessDispatchOrder_AvailableToProcess once per Execute and reports the outcome,
    ''' messages and elapsed time in a ProcResult.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Local variable store processing information
        ''' </summary>
        ''' <remarks></remarks>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute and handed to the result, so messages belong to
        ''' one call only while calls on one instance do not overlap.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        ''' <summary>
        ''' List of cache items to expire
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)

        ''' <summary>
        ''' Name of the Cache to Expire
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property CacheName As String = "DispatchOrder_AvailableToProcess"

        ''' <summary>
        ''' Does the current Cache Item Exist
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only for exactly one match; an ID held twice returns False, as does an ID
                ' not held.
                Return (From item As Framework.CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Credentials are only used inside Execute; a Nothing value shows up there as an error
        ''' recorded in the result.
        ''' </summary>
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Undo False marks the order available to process and True reverses it. Errors from
        ''' opening the connection onwards are recorded in the result, not thrown; a failure while
        ''' building parameters still propagates, after the hour glass is hidden.
        ''' </summary>
        Public Function Execute(
            Optional ByVal DispatchOrderID As Integer? = Nothing,
            Optional Undo As Boolean = False
        ) As ProcResult
            Dim params As New List(Of SqlParameter)
            ' This proc returns no activity date, so Finalise is always told there is none.
            Const procHasActivityDate As Boolean = False
            Dim procActivityDate As String = Nothing
            ' Stamped before anything runs, so it moves even when the call fails.
            APSV.LastActivityDateTime = Date.Now
            Try
                '===========================================================================
                'Build the list of parameters from the arguments passed to the function
                '===========================================================================
                params.Add(Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))
                ' Sent as a bit; the default False is always sent, never left out.
                params.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                '===========================================================================
                'Add the details of the proc to be executed to the result object
                '===========================================================================
                Const procName As String = "usp_ProcessDispatchOrder_AvailableToProcess"
                Const rootName As String = "DispatchOrder_AvailableToProcess"

                ' Parameters holds the same list that is given to the command, so the result shows
                ' the values actually sent.
                Dim result As New ProcResult() With {
                    .ProcName = procName,
                    .RootName = rootName,
                    .Parameters = params,
                    .ProcType = ProcType.PROCESS
                }

                '===========================================================================
                'Show an hour glass if running in the desktop client
                '===========================================================================
                APSV.ShowDALHourGlass?.Invoke()

                '===========================================================================
                'Create our database connection
                'For each data action we create a new connection. This means we don't have 
                'to constantly lock and dispose of the connection.
                '===========================================================================
                Dim conn As New Connection

                '===========================================================================
                'Prepare to get the result of the proc execution
                '===========================================================================
                Dim Cmd As New SqlCommand

                '===========================================================================
                'Start a stopwatch
                '===========================================================================
                Dim startTicks As Long = Date.Now.Ticks

                '===========================================================================
                ' Reset our info message holder
                '===========================================================================
                _infoMessage = New Text.StringBuilder
                ' Timing starts before the connection is opened, so the elapsed time given to
                ' Finalise includes the open as well as the proc.
                Try
                    '===========================================================================
                    'Attempt to open our database connection
                    '===========================================================================
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open is raised as a general Exception, so it is recorded as an
                        ' application error, not a SQL one.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    '===========================================================================
                    'Define our command object
                    '===========================================================================
                    Cmd.Connection = conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    ' The same number is passed to the cache expiry save below.
                    Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDispatchOrder_AvailableToProcess)

                    '===========================================================================
                    'This SP does not handle :copy: parameters so we don't include them here
                    '===========================================================================
                    Cmd.CommandText = result.ProcName
                    ' Once added here the parameters belong to this command and cannot be added to
                    ' another command.
                    Cmd.Parameters.AddRange(params.ToArray())

                    '===========================================================================
                    ' Add our info message event handler
                    '===========================================================================
                    AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    '===========================================================================
                    'Execute the proc
                    '===========================================================================
                    Cmd.ExecuteNonQuery()

                    '===========================================================================
                    ' Tell the API to expire any data linked to this silo. We won't do this
                    ' if we're running under Web because there will be a better object in 
                    ' the web code that deals with the expiry (By discarding the table)
                    '===========================================================================
                    If Not APSV.IsWeb Then
                        ' Reached only when the proc ran without an exception, and skipped under
                        ' Web.
                        APSV.DataLayer.DBWebCacheExpiry.Save(20662)
                    End If

                    '===========================================================================
                    'Record the result
                    '===========================================================================
                    result.Finalise(procActivityDate, startTicks, Nothing, Nothing, Nothing, procHasActivityDate)

                Catch ex As SqlException
                    '===========================================================================
                    'SQL Exception (Usually Database related)
                    '===========================================================================
                    result.Finalise(procActivityDate, startTicks, Nothing, Nothing, ex, procHasActivityDate)

                Catch ex As Exception
                    '===========================================================================
                    'Other error  (Usually Application related)
                    '===========================================================================
                    result.Finalise(procActivityDate, startTicks, Nothing, ex, Nothing, procHasActivityDate)

                Finally
                    '===========================================================================
                    ' Save the information message raised during the execution of this code
                    '===========================================================================
                    result.Information = _infoMessage

                    '===========================================================================
                    ' Remove our info message event handler
                    '===========================================================================
                    If Cmd.Connection IsNot Nothing Then
                        ' Cmd.Connection is still Nothing when the open failed, and then no
                        ' handler was ever added.
                        RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    '===========================================================================
                    ' Expire related cache
                    '===========================================================================
                    CacheExpiry.ExpireProcessRelatedCache()

                    '===========================================================================
                    'Close the connection and dispose of it
                    '===========================================================================
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                '===========================================================================
                'Set the function result to be the final result object
                '===========================================================================
                Return result

            Finally
                '===========================================================================
                'Hide the hour glass if running in the desktop client
                '===========================================================================
                APSV.HideDALHourGlass?.Invoke()

            End Try
        End Function


        ''' <summary>
        ''' Receives PRINT output and other low-severity server messages only while attached, one
        ''' line each.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace

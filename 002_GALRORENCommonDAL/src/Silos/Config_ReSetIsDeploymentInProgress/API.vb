' Runs a parameterless stored procedure that resets a deployment-in-progress setting, and returns
' a ProcResult that describes the outcome. Execute opens a connection with the stored credentials
' and attaches Proc_InfoMessage, which collects server messages in a shared StringBuilder. It then
' finalises the result with any exception it caught. Cleanup always copies those messages into the
' result, detaches the handler, expires process-related cache and closes the connection. A busy
' indicator is shown during the call and hidden in an outer Finally.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Config_ReSetIsDeploymentInProgress
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_ReSetIsDeploymentInProgress"
        ''' <summary>
        ''' True only when exactly one cached item has this id, so both no match and duplicate ids
        ''' give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Public Function Execute() As ProcResult
            Dim result As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim id As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try
                result = New ProcResult With {.ProcName = "usp_System_ProcessConfig_ReSetIsDeploymentInProgress", .RootName = "Config_ReSetIsDeploymentInProgress", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()

                Dim c As New Connection
                Dim command As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                ' Reset on each call, and Proc_InfoMessage appends to it, so it must exist before
                ' the handler is attached.
                _infoMessage = New StringBuilder
                Try
                    If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)
                    command.Connection = c.Conn
                    command.CommandType = CommandType.StoredProcedure
                    command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_ReSetIsDeploymentInProgress)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(parameters.ToArray)
                    ' Attached before the command runs so that messages raised while the procedure
                    ' executes are captured.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    command.ExecuteNonQuery()

                    ' Reached only after the procedure has succeeded, and runs only outside the
                    ' web host.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16108)

                    result.Finalise(id, startTicks,,,, False)
                Catch ex1 As SqlException
                    ' SqlExceptions and other exceptions go into different argument positions of
                    ' Finalise, and success passes neither.
                    result.Finalise(id, startTicks,,, ex1, False)
                Catch ex2 As Exception
                    result.Finalise(id, startTicks, , ex2, , False)
                Finally
                    result.Information = _infoMessage
                    If command.Connection IsNot Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs whether the procedure call succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If c IsNot Nothing Then c.CloseConn()
                    c.Dispose()
                End Try
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return result

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace

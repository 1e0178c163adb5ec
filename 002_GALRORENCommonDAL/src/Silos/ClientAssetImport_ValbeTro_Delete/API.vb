' Opens a connection with the stored credentials, runs the delete procedure with no parameters,
' and returns a ProcResult that Finalise completes on every path. Proc_InfoMessage appends the
' server's informational messages to a per-call builder, which becomes the result's Information.
' Cleanup always removes the handler, clears the ValbeTro import-count cache and closes the
' connection. The hourglass callbacks wrap the whole sequence.
Option Strict Off
Option Explicit On
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Extensions
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetImport_ValbeTro_Delete
	''' <summary>
	''' Runs usp_ProcessClientAssetImport_ValbeTro_Delete with no parameters; failures are
	''' recorded in the ProcResult rather than thrown.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Private _infoMessage As Text.StringBuilder
        ''' <summary>
        ''' Instance-level cache entries that CacheExists searches.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientAssetImport_ValbeTro_Delete"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Only one matching entry counts. A duplicate id returns False, just as a missing
                ' id does.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim msgBoxPrompt As String = Nothing

            ' Set before any work, so failed calls still update the activity time.
            LastActivityDateTime = DateTime.Now

            Try

                ' Parameters refers to the same empty list that is added to the command below.
                Dim result As ProcResult = New ProcResult() With {.ProcName = "usp_ProcessClientAssetImport_ValbeTro_Delete", .RootName = "ClientAssetImport_ValbeTro_Delete", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                ShowDALHourGlass?.Invoke()

                Dim connection As Connection = New Connection()
                Dim command As SqlCommand = New SqlCommand()
                Dim startTime As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder()
                Try

                    ' Turning a failed open into an exception routes ConnectionError through the
                    ' general Catch into the result.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    command.Connection = connection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' If no override is given, the configured timeout for this procedure applies.
                    ' Passing 300 sets a 300-second limit.
                    command.CommandTimeout = If(OverrideQueryTimeout Is Nothing, DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientAssetImport_ValbeTro_Delete), OverrideQueryTimeout)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(parameters.ToArray)
                    ' Server messages are collected into the builder created for this
                    ' call.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    command.ExecuteNonQuery()
                    result.Finalise(msgBoxPrompt, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A SqlException fills the fifth Finalise argument, and any other exception
                    ' fills the fourth.
                    result.Finalise(msgBoxPrompt, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(msgBoxPrompt, startTime, Nothing, ex, Nothing, False)
                Finally
                    result.Information = _infoMessage
                    ' If the open failed, command.Connection is still Nothing, so there is no
                    ' handler to remove.
                    If command.Connection IsNot Nothing Then
                        RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs whether the delete succeeded or failed, so the import count cache is
                    ' always dropped.
                    CacheExpiry.ExpireProcessRelatedCache()
                    connection?.CloseConn()
                    connection.Dispose()
                End Try

                Return result

            Finally
                HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

	End Class
End Namespace

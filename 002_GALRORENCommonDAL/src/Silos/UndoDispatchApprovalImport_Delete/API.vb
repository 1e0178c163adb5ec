' Runs a single stored procedure that takes one nullable dispatch order ID, and reports the
' outcome as a ProcResult. Execute builds the parameter, opens a connection with the stored
' credentials and hooks the connection's info messages into a per-call StringBuilder. It then runs
' the procedure without reading any rows. On success or failure, the result is finalised, given
' the collected messages, the namespace's cache-expiry hook runs and the connection is closed
' before returning.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.UndoDispatchApprovalImport_Delete

    ''' <summary>
    '''Carries out "usp_ProcessUndoDispatchApprovalImport_Delete"
    ''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		' SqlMessage returned by the stored proc
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of CacheItem)
		Friend Property CacheName As String

		''' <summary>
		''' True only when exactly one cached item has this ID, so no match and duplicate IDs both
		''' give False; the Where scans the whole collection on every read.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)

			CacheItemList = New BlockingCollection(Of CacheItem)
			CacheName = "UndoDispatchApprovalImport_Delete"

			_appDbCredentials = appDbCredentials
		End Sub

        Public Function Execute( _
         Optional ByVal DispatchOrderID As Integer? = Nothing _
        ) As ProcResult

            Dim _parameterList As New List(Of SqlParameter)
            Dim _extraInfo As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try
                _parameterList.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

                Dim retVal As New ProcResult With {.ProcName = "usp_ProcessUndoDispatchApprovalImport_Delete", .RootName = "UndoDispatchApprovalImport_Delete", .Parameters = _parameterList, .ProcType = ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim procBeginTicks As Long = DateTime.Now.Ticks
                ' Reset on each call so Information holds only the messages raised by this
                ' execution.
                _infoMessage = New StringBuilder
                Try
                    ' A failed open is raised as an exception with the connection error text, and
                    ' the general Catch below turns it into a failed ProcResult instead of letting
                    ' it escape.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessUndoDispatchApprovalImport_Delete)

                    cmd.CommandText = retVal.ProcName
                    cmd.Parameters.AddRange(_parameterList.ToArray())

                    ' SQL Server sends PRINT output and low-severity messages through InfoMessage,
                    ' and the handler appends each one to _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' Database errors fill a different Finalise argument from other exceptions, so
                    ' the result can tell the two apart; neither is rethrown.
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, ex, Nothing, False)
                Finally
                    retVal.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' The guard is needed because cmd.Connection stays Nothing when the open
                        ' failed before it was assigned.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return retVal

            Finally

                ' This runs even when building the parameter or the result throws, so the
                ' hourglass is hidden on every exit.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

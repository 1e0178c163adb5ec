' Runs the commit stored procedure for one optional dispatch order ID and wraps the outcome in a
' ProcResult. Execute opens a connection from the stored credentials, gathers the procedure's info
' messages into a StringBuilder that is reset on every call, and runs the procedure as a
' non-query. After a successful run, and only outside the web context, it also saves a fixed
' cache-expiry value through the data layer. Every outcome is finalised into the result and not
' thrown, and cleanup always attaches the messages, runs the cache hook and closes the connection.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.UndoDispatchApproval_Commit

    ''' <summary>
    '''Carries out "usp_ProcessUndoDispatchApproval_Commit"
    ''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		' SqlMessage returned by the stored proc
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of CacheItem)
		Friend Property CacheName As String

		''' <summary>
		''' Returns True only when exactly one item in the collection has this ID; zero matches or
		''' repeated IDs give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)

			CacheItemList = New BlockingCollection(Of CacheItem)
			CacheName = "UndoDispatchApproval_Commit"

			_appDbCredentials = appDbCredentials
		End Sub

        Public Function Execute( _
         Optional ByVal DispatchOrderID As Integer? = Nothing _
        ) As ProcResult

            Dim _parameterList As New List(Of SqlParameter)
            Dim _extraInfo As String = Nothing

            ' This is stamped before any work starts, so the activity time moves even when the
            ' call later fails.
            APSV.LastActivityDateTime = DateTime.Now
            Try
                _parameterList.Add(ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

                Dim retVal As New ProcResult With {.ProcName = "usp_ProcessUndoDispatchApproval_Commit", .RootName = "UndoDispatchApproval_Commit", .Parameters = _parameterList, .ProcType = ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim procBeginTicks As Long = DateTime.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure from the data layer rather than left
                    ' at the command default.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessUndoDispatchApproval_Commit)

                    cmd.CommandText = retVal.ProcName
                    cmd.Parameters.AddRange(_parameterList.ToArray())

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' This sits after ExecuteNonQuery inside the Try, so it runs only when the
                    ' procedure did not throw. If Save throws, the general Catch records the call
                    ' as failed even though the procedure has already run.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(22176)
                    End If

                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A database error is passed in the SqlException slot of Finalise and a
                    ' general error in the slot before it; neither is rethrown.
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    retVal.Finalise(_extraInfo, procBeginTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Assigned in Finally, so messages printed before a failure still reach the
                    ' caller alongside the error.
                    retVal.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' This runs on success and on failure alike, after the handler has been
                    ' removed and before the connection closes.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return retVal

            Finally

                ' The outer Finally hides the hourglass on every exit, including a throw while the
                ' parameter or result is being built.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

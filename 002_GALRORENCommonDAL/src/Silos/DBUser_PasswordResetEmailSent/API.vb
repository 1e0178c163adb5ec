' Runs the stored procedure usp_Permissions_ProcessDBUser_PasswordResetEmailSent for an optional
' DBUserID and returns a ProcResult describing the outcome. Execute opens a connection with the
' credentials given to the constructor and attaches Proc_InfoMessage so server info messages
' collect in _infoMessage. That text is then copied into the result. Connection and SQL failures
' are not rethrown but passed to Finalise. Process-related cache expiry and the hourglass hide run
' whether the call succeeds or fails.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace Silos.DBUser_PasswordResetEmailSent
Public Class API

	Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)

	Friend Property CacheName As String = "DBUser_PasswordResetEmailSent"

	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder				   ' info messages from the stored proc


	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one item has this id, so zero matches or a duplicated id both
			' give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property


	Public Sub New(appDbCredentials As AppDBCredentials)
		' we want to know what silo this API is operating against so we can use it when executing procs
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ProcResult

		Dim params As New List(Of SqlParameter) ' paramters to pass to the stored proc
		Dim errorString As String = Nothing		' the error returned by the stored proc, if any


		APSV.LastActivityDateTime = DateTime.Now

		Try
			params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
			Dim procResult = New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetEmailSent", .RootName = "DBUser_PasswordResetEmailSent", .Parameters = params, .ProcType = ProcType.PROCESS}

			APSV.ShowDALHourGlass?.Invoke()

			Dim conn = New Connection()
			Dim cmd As New SqlCommand
			Dim timer As Long = Date.Now.Ticks

			' Reset on each call so the result carries only this run's messages.
			_infoMessage = New StringBuilder
			Try
				' A failed open becomes an exception carrying ConnectionError, caught by the
				' general handler below.
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				Else
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' The timeout is looked up per procedure rather than using the SqlCommand
					' default.
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_PasswordResetEmailSent)
					cmd.CommandText = procResult.ProcName
					cmd.Parameters.AddRange(params.ToArray())


					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()

					' save the cache expiry into the db
					If Not APSV.IsWeb Then
						' Only non-web processes write this expiry value.
						APSV.DataLayer.DBWebCacheExpiry.Save(18250)
					End If

					procResult.Finalise(errorString, timer, Nothing, Nothing, Nothing, False)
				End If
			Catch ex As SqlException
				procResult.Finalise(errorString, timer, Nothing, Nothing, ex, False)
			Catch ex As Exception
				procResult.Finalise(errorString, timer, Nothing, ex, Nothing, False)
			Finally
				' Runs on success and failure, so Information holds whatever messages arrived
				' before any error.
				procResult.Information = _infoMessage
				If cmd.Connection IsNot Nothing Then
					' Detaches the handler so this connection no longer raises events into this
					' instance.
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				' Cache is expired even when the procedure failed.
				CacheExpiry.ExpireProcessRelatedCache()

				If conn IsNot Nothing Then
					conn.CloseConn()
				End If
				conn.Dispose()
			End Try

			Return procResult

		Finally
			' Runs even if an exception escapes the inner block, so the hourglass shown earlier is
			' always hidden.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

		_infoMessage.AppendLine(e.Message)

	End Sub

End Class
End Namespace

' Runs the parameterless overnight login-session procedure and reports the outcome as a
' ProcResult. Execute takes its timeout either from the caller or from the data layer's
' per-procedure setting. It gathers server info messages through Proc_InfoMessage into the
' _infoMessage buffer and records any failure via Finalise instead of throwing.
' CacheExpiry.ExpireProcessRelatedCache runs in Finally, so the LoginSession and
' UnauthorisedSession caches are emptied whether or not the procedure succeeded.
Imports GALROREN.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.LoginSession_Overnight

	Public Class API

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "LoginSession_Overnight"

		Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
		Private _infoMessage As StringBuilder

		''' <summary>
		''' True only when exactly one cached item carries this ID; no match and duplicate IDs both
		''' give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' OverrideQueryTimeout, when given, replaces the configured timeout; for example 600 sets
		''' a 600-second CommandTimeout.
		''' </summary>
		Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

			' Stays empty because the procedure takes no parameters; the empty list is still
			' recorded on the result and attached to the command.
			Dim ParamList As New List(Of SqlClient.SqlParameter)
			Dim ProcResult As Framework.ProcResult

			Dim exceptionMessageProcDebug As String = vbNullString
			Dim StartDateTime As Long

			APSV.LastActivityDateTime = DateTime.Now

			Try

				ProcResult = New Framework.ProcResult
				ProcResult.ProcName = "usp_System_ProcessLoginSession_Overnight"
				ProcResult.RootName = "LoginSession_Overnight"
				ProcResult.Parameters = ParamList
				ProcResult.ProcType = Constants.Enums.ProcType.PROCESS
				APSV.ShowDALHourGlass?.Invoke()

				Dim DBConn As New Framework.Connection
				Dim cmdProc As New SqlClient.SqlCommand
				StartDateTime = DateTime.Now.Ticks

				_infoMessage = New StringBuilder
				Try
					' A failed open is turned into an exception so the general Catch below records
					' the connection error on the result.
					If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

					cmdProc.Connection = DBConn.Conn
					cmdProc.CommandType = CommandType.StoredProcedure

					If OverrideQueryTimeout Is Nothing Then
						cmdProc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessLoginSession_Overnight)
					Else
						cmdProc.CommandTimeout = OverrideQueryTimeout
					End If

					cmdProc.CommandText = ProcResult.ProcName
					cmdProc.Parameters.AddRange(ParamList.ToArray())

					' Attached before the call so messages raised during execution are captured,
					' and removed again in Finally.
					AddHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmdProc.ExecuteNonQuery()

					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime)

				Catch ex As SqlClient.SqlException
					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime, sqlException:=ex)
				Catch ex As Exception
					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime, exception:=ex)
				Finally
					' Whatever the outcome, the messages gathered so far are attached to the
					' result.
					ProcResult.Information = _infoMessage

					If cmdProc.Connection IsNot Nothing Then
						RemoveHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					CacheExpiry.ExpireProcessRelatedCache()

					If DBConn IsNot Nothing Then
						DBConn.CloseConn()
					End If
					DBConn.Dispose()
				End Try

				Return ProcResult

			Finally
				' Pairs with the ShowDALHourGlass call above and still runs if building the result
				' threw.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Appends each server info or print message as its own line.
		''' </summary>
		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

	Public Class CacheExpiry

		''' <summary>
		''' Empties both caches, so the next LoginSession.Get finds no entry and queries the
		''' database again.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			APSV.DataLayer.LoginSession.CacheItemList.Clear()
			APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

		End Sub

	End Class

End Namespace

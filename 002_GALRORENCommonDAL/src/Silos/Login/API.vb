' Runs the usp_Permissions_ProcessLogin stored procedure for a login attempt and wraps the outcome
' in a ProcResult. Execute builds the parameters and opens a connection from the credentials given
' to the constructor. Server info messages are collected through Proc_InfoMessage into the
' _infoMessage buffer, and the DBUserID output is read back as the return value. Failures are
' recorded via Finalise rather than thrown. The Finally blocks detach the handler, run cache
' expiry, close the connection and hide the busy indicator whatever the outcome.
Imports GALROREN.Common.DAL.Framework
Imports System.Runtime.CompilerServices
Imports System.Text
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Login

	Public Class API

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Login"

		Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
		''' <summary>
		''' Reset at the start of each Execute and filled by Proc_InfoMessage while the command
		''' runs; its contents become ProcResult.Information.
		''' </summary>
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
		''' Nothing for the Boolean IsTrustDevice means False, so leaving it out sends a false bit
		''' rather than a null.
		''' </summary>
		Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional ProcessID As Integer? = Nothing, Optional DeviceName As String = Nothing, Optional IsTrustDevice As Boolean = Nothing, Optional TwoFactorTypeID As Integer? = Nothing) As Framework.ProcResult

			Dim ParamList As New List(Of SqlClient.SqlParameter)
			Dim ProcResult As Framework.ProcResult

			Dim exceptionMessageProcDebug As String = vbNullString
			Dim StartDateTime As Long

			APSV.LastActivityDateTime = DateTime.Now

			Try

				' InputOutput so the procedure can hand back a user ID; it is read back below by
				' the name @DBUserID.
				ParamList.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
				ParamList.Add(Helpers.ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, ProcessID))
				ParamList.Add(Helpers.ParameterHelper.CreateParameter("DeviceName", SqlDbType.VarChar, ParameterDirection.Input, DeviceName))
				ParamList.Add(Helpers.ParameterHelper.CreateParameter("IsTrustDevice", SqlDbType.Bit, ParameterDirection.Input, IsTrustDevice))
				ParamList.Add(Helpers.ParameterHelper.CreateParameter("TwoFactorTypeID", SqlDbType.Int, ParameterDirection.Input, TwoFactorTypeID))

				ProcResult = New Framework.ProcResult
				ProcResult.ProcName = "usp_Permissions_ProcessLogin"
				ProcResult.RootName = "Login"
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
					cmdProc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessLogin)

					cmdProc.CommandText = ProcResult.ProcName
					cmdProc.Parameters.AddRange(ParamList.ToArray())

					' Attached before the call so messages raised during execution are captured,
					' and removed again in Finally whatever the outcome.
					AddHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmdProc.ExecuteNonQuery()

					' A DBNull output maps to Nothing, so the caller sees no user ID instead of a
					' cast failure.
					If cmdProc.Parameters("@DBUserID").Value Is DBNull.Value Then
						ProcResult.ReturnValue = Nothing
					Else
						ProcResult.ReturnValue = DirectCast(cmdProc.Parameters("@DBUserID").Value, Integer?)
					End If
					' Only non-web hosts save this cache-expiry entry, and only after the
					' procedure ran without error.
					If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21277)
					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime)

				Catch ex As SqlClient.SqlException
					' Errors are stored on the result through Finalise, not rethrown, so callers
					' must check the returned ProcResult.
					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime, sqlException:=ex)
				Catch ex As Exception
					ProcResult.Finalise(exceptionMessageProcDebug, StartDateTime, exception:=ex)
				Finally
					ProcResult.Information = _infoMessage

					If cmdProc.Connection IsNot Nothing Then
						RemoveHandler cmdProc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Runs in Finally, so cache expiry happens even when the procedure or the
					' connection failed.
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

End Namespace

' Runs usp_Permissions_ProcessDBUser_SqlLoginAgentPassword once per Execute call with the supplied
' password and returns a ProcResult instead of throwing. Server info messages raised during the
' call are gathered by Proc_InfoMessage and copied into the result. After every attempt
' process-related cache is expired, and on success outside the web host a further cache expiry is
' saved.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBUser_SqlLoginAgentPassword

#Region "API"

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Reset at the start of each Execute, so it holds only the latest call's messages.
		''' </summary>
		Private _infoMessage As Text.StringBuilder

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "DBUser_SqlLoginAgentPassword"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(
			Optional UserPassword As String = Nothing
		) As ProcResult
			Dim PPRParams As New List(Of SqlClient.SqlParameter)
			Dim FailureMessage As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now
			Try
				PPRParams.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
				Dim PPR As New ProcResult
				PPR.ProcName = "usp_Permissions_ProcessDBUser_SqlLoginAgentPassword"
				PPR.RootName = "DBUser_SqlLoginAgentPassword"
				PPR.Parameters = PPRParams
				PPR.ProcType = Enums.ProcType.PROCESS
				APSV.ShowDALHourGlass?.Invoke()
				Dim Conn As New Connection
				Dim Proc As New SqlClient.SqlCommand
				Dim ProcLaunchID As Long = DateTime.Now.Ticks
				_infoMessage = New Text.StringBuilder
				Try
					If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(Conn.ConnectionError)
					End If
					Proc.Connection = Conn.Conn
					Proc.CommandType = CommandType.StoredProcedure
					Proc.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_Permissions_ProcessDBUser_SqlLoginAgentPassword)
					Proc.CommandText = PPR.ProcName
					Proc.Parameters.AddRange(PPRParams.ToArray)
					' Attached to the connection rather than the command, and detached in Finally
					' before the connection closes.
					AddHandler Proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					Proc.ExecuteNonQuery()
					' Reached only when ExecuteNonQuery returns without error, and skipped in the
					' web host.
					If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18253)
					PPR.Finalise(FailureMessage, ProcLaunchID)
				Catch SqlErr As SqlClient.SqlException
					' Errors are recorded through Finalise, not rethrown, so callers must check
					' the returned ProcResult.
					PPR.Finalise(FailureMessage, ProcLaunchID, , , SqlErr)
				Catch ex As Exception
					PPR.Finalise(FailureMessage, ProcLaunchID, , ex)
				Finally
					' Runs on success and failure alike, so messages raised before a failure are
					' still returned and the cache is still expired.
					PPR.Information = _infoMessage
					If Proc.Connection IsNot Nothing Then RemoveHandler Proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
					CacheExpiry.ExpireProcessRelatedCache()
					If Conn IsNot Nothing Then
						Conn.CloseConn()
					End If
					Conn.Dispose()
					Proc.Dispose()
				End Try
				Return PPR
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

#End Region

End Namespace

' Runs usp_ProcessClientSIMIMEI_Commit for an optional client and returns a ProcResult that
' carries the outcome and any informational messages the procedure emitted. Those messages are
' gathered through the connection's InfoMessage event into a builder that is replaced on each call
' and attached to the result. Afterwards the ClientSIMIMEI read cache is cleared whether or not
' the call succeeded, so later reads reflect the processed data.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.ServiceAdapters
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants.Enums

Namespace Silos.ClientSIMIMEI_Commit
Public Class API
	' Specialised class for storing data in a Collection
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
	Friend Property CacheName As String = "ClientSIMIMEI_Commit"

	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	Public Function Execute(Optional ClientID As Integer? = Nothing) As ProcResult
		Dim sqlParameters As New List(Of SqlParameter)
		Dim errorMsg As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			sqlParameters.Add(parameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			Dim procResult As New ProcResult With {
					.ProcName = "usp_ProcessClientSIMIMEI_Commit",
					.RootName = "ClientSIMIMEI_Commit",
					.Parameters = sqlParameters,
					.ProcType = ProcType.PROCESS
					}
			APSV.ShowDALHourGlass?.Invoke()
			Dim conn = New Connection()
			Dim cmd As New SqlCommand
			Dim timeOfCall As Long = System.DateTime.Now.Ticks

			' Created before the connection opens, so both the handler and the Finally block
			' always have a builder to use.
			_infoMessage = New StringBuilder()
			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientSIMIMEI_Commit)
				cmd.CommandText = procResult.ProcName
				cmd.Parameters.AddRange(sqlParameters.ToArray())

				' Handle Messages
				' InfoMessage carries the procedure's PRINT and low-severity RAISERROR output.
				' Attaching before execution catches all of it.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()
				procResult.Finalise(errorMsg, timeOfCall, Nothing, Nothing, Nothing, False)
			Catch ex As Microsoft.Data.SqlClient.SqlException
				procResult.Finalise(errorMsg, timeOfCall, Nothing, Nothing, ex, False)
			Catch ex As Exception
				procResult.Finalise(errorMsg, timeOfCall, Nothing, ex, Nothing, False)
			Finally
				' Set even on failure, so callers still see messages printed before an error.
				procResult.Information = _infoMessage
				' The connection is assigned only after OpenConn succeeds, so this check skips
				' removal when the handler was never attached.
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Clears the ClientSIMIMEI silo's cache, not this class's own list.
				CacheExpiry.ExpireProcessRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return procResult

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' Appends each message on its own line, in the order the messages arrive.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace

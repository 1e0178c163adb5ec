' Runs the stored procedure usp_Permissions_ProcessDBUser_Verified for one user through Execute. A
' web call needs a WebUID, and a supplied WebUID must pass the DAL security lookup and then the
' role access check before any connection is opened. The procedure runs as a non-query with the
' stored credentials, and the InputOutput DBUserID comes back as ReturnValue. Non-web callers also
' record a web cache expiry before the result is finalised. Finally blocks close the connection
' and hide the hourglass whatever the outcome.
#Region "Imports"
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Vars
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.DBUser_DALSecurity
#End Region

Namespace Silos.DBUser_Verified

#Region "Api"


''' <summary>
''' The database access methods for this process.
''' </summary>
Public Class API

#Region "Member Vars"

	''' <summary>
	''' Set once by the constructor and used to open a fresh connection on each Execute call.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Instance"

	''' <summary>
	''' Initialize by passing in the user credentials
	''' </summary>
	Public Sub New(appDbCredentials As AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Process Cache"

	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)

	Friend Property CacheName As String = "DBUser_Verified"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' Gives True only for exactly one matching CacheItemID; zero or several matches both
			' give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region


	Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult

		'add params
		Dim params As New List(Of SqlParameter)
		Dim compositeUserName As String = Nothing
		APSV.LastActivityDateTime = Now

		Try

			' usp_Permissions_ProcessDBUser_Verified -----------------------------------------------------------------------------------
			params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
			params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
			' -------------------------------------------------------------------------------------------------------------------------------
			Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_Verified", .RootName = "DBUser_Verified", .Parameters = params, .ProcType = ProcType.PROCESS}

			' A web call with no WebUID returns at once, without any security check or connection.
			If APSV.IsWeb AndAlso Not WebUID.HasValue Then
				'this can happen when an automtic logoff has occured.
				result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return result
			End If

			If WebUID.HasValue Then

				' check process security:
				Dim procResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

				If Not procResult.Success Then
					result.Finalise(compositeUserName, Nothing, procResult.ExtendedErrorMessage)
					Return result
				Else
					' The first row of the security result gives the user name that every later
					' Finalise call reports.
					compositeUserName = procResult.Data.Rows(0).Field(Of String)(Fields.CompositeUserName)

					' check role security:
					procResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, procResult.Data.Rows(0).Field(Of Integer)(Fields.UserRoleID))

					If Not procResult.Success Then
						result.Finalise(compositeUserName, Nothing, procResult.ExtendedErrorMessage)
						Return result
					ElseIf procResult.Data.IsEmpty Then
						' Reached when the role check succeeds but returns no rows; the procedure
						' is not run.
						result.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data")
						Return result
					End If
				End If
			End If

			APSV.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection
			Dim cmd As New SqlCommand
			Dim ticksStart As Long = Date.Now.Ticks

			Dim infoMessage As New Text.StringBuilder
			' Collects server info messages during the call; they are copied onto the result
			' whether the command succeeds or throws.
			Dim infoHandler As SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)
			Try

				' The connection error text becomes an exception, so the general Catch below
				' handles it.
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_Verified)
				cmd.CommandText = result.ProcName

				cmd.Parameters.AddRange(params.ToArray)

				AddHandler cmd.Connection.InfoMessage, infoHandler

				cmd.ExecuteNonQuery()

				' DBUserID is InputOutput, so its post-call value becomes the result's
				' ReturnValue, with a database null mapped to Nothing.
				If cmd.Parameters("@DBUserID").Value Is System.DBNull.Value Then
					result.ReturnValue = Nothing
				Else
					result.ReturnValue = cmd.Parameters("@DBUserID").Value
				End If

				' Happens only after the procedure has run without an exception, and only for
				' non-web callers, before the result is finalised.
				If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21274)

				result.Finalise(compositeUserName, ticksStart)

			Catch sqle As SqlException
				result.Finalise(compositeUserName, ticksStart, sqlException:=sqle)

			Catch e As Exception
				result.Finalise(compositeUserName, ticksStart, exception:=e)

			Finally
				result.Information = infoMessage
				If Not cmd.Connection Is Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, infoHandler
				End If

				'expire all related cache
				CacheExpiry.ExpireProcessRelatedCache()

				If Not conn Is Nothing Then
					conn.CloseConn()
				End If
				' Dispose runs after CloseConn on every path through the inner Try.
				conn.Dispose()
			End Try

			Return result

		Finally

			' Hides the hourglass on every exit, including early returns made before it was shown.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

End Class

#End Region

End Namespace

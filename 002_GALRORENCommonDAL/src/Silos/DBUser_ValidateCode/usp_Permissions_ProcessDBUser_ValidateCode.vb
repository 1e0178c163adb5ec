' Runs the stored procedure usp_Permissions_ProcessDBUser_ValidateCode through Execute. A web call
' with no WebUID is refused before any database work. When a WebUID is given, the user must pass
' the DAL security lookup and then the role access check. The procedure then runs as a non-query
' on a new connection. The InputOutput DBUserID, any server info messages, the timing and any
' error all end up on the returned ProcResult.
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

Namespace Silos.DBUser_ValidateCode

#Region "Api"


''' <summary>
''' The database access methods for this process.
''' </summary>
Public Class API

#Region "Member Vars"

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

	Friend Property CacheName As String = "DBUser_ValidateCode"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has the given id, so no match and duplicate
			' ids both give False; each lookup scans the whole list.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region


	Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional IsPasswordReset As Boolean = False, Optional IsVerify As Boolean = False, Optional ValidationCode As String = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult

		'add params
		Dim params As New List(Of SqlParameter)
		Dim compositeUserName As String = Nothing
		' Stamped on every call, including calls that the security checks reject later.
		APSV.LastActivityDateTime = Now

		Try

			' usp_Permissions_ProcessDBUser_ValidateCode -----------------------------------------------------------------------------------
			params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
			params.Add(ParameterHelper.CreateParameter("IsPasswordReset", SqlDbType.Bit, ParameterDirection.Input, IsPasswordReset))
			params.Add(ParameterHelper.CreateParameter("IsVerify", SqlDbType.Bit, ParameterDirection.Input, IsVerify))
			params.Add(ParameterHelper.CreateParameter("ValidationCode", SqlDbType.VarChar, ParameterDirection.Input, ValidationCode))
			params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
			' -------------------------------------------------------------------------------------------------------------------------------
			Dim result As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_ValidateCode", .RootName = "DBUser_ValidateCode", .Parameters = params, .ProcType = ProcType.PROCESS}

			' In web mode a missing WebUID ends the call here, and Finalise gets only its final
			' flag set to True.
			If APSV.IsWeb AndAlso Not WebUID.HasValue Then
				'this can happen when an automtic logoff has occured.
				result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return result
			End If

			' Security is checked only when a WebUID is supplied, so a non-web call without one
			' goes straight to the procedure.
			If WebUID.HasValue Then

				' check process security:
				Dim procResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

				If Not procResult.Success Then
					result.Finalise(compositeUserName, Nothing, procResult.ExtendedErrorMessage)
					Return result
				Else
					' A successful security lookup is expected to hold at least one row; that
					' first row supplies the user name for the result and the role id for the next
					' check.
					compositeUserName = procResult.Data.Rows(0).Field(Of String)(Fields.CompositeUserName)

					' check role security:
					procResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, procResult.Data.Rows(0).Field(Of Integer)(Fields.UserRoleID))

					If Not procResult.Success Then
						result.Finalise(compositeUserName, Nothing, procResult.ExtendedErrorMessage)
						Return result
					ElseIf procResult.Data.IsEmpty Then
						' An empty role-check result counts as no permission, even when the lookup
						' itself succeeded.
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
			' Info messages the server raises while the command runs are appended here, and the
			' Finally block attaches them to the result on success or failure.
			Dim infoHandler As SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)
			Try

				' A failed open is turned into an exception, so the general Catch below finalises
				' the result with the connection error.
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_ValidateCode)
				cmd.CommandText = result.ProcName

				cmd.Parameters.AddRange(params.ToArray)

				AddHandler cmd.Connection.InfoMessage, infoHandler

				cmd.ExecuteNonQuery()

				' The InputOutput DBUserID is read back after execution, and a database null
				' becomes Nothing in ReturnValue.
				If cmd.Parameters("@DBUserID").Value Is System.DBNull.Value Then
					result.ReturnValue = Nothing
				Else
					result.ReturnValue = cmd.Parameters("@DBUserID").Value
				End If

				result.Finalise(compositeUserName, ticksStart)

			Catch sqle As SqlException
				result.Finalise(compositeUserName, ticksStart, sqlException:=sqle)

			Catch e As Exception
				result.Finalise(compositeUserName, ticksStart, exception:=e)

			Finally
				result.Information = infoMessage
				' If opening failed, cmd.Connection was never assigned, so there is no connection
				' whose handler needs removing.
				If Not cmd.Connection Is Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, infoHandler
				End If

				'expire all related cache
				CacheExpiry.ExpireProcessRelatedCache()

				If Not conn Is Nothing Then
					conn.CloseConn()
				End If
				conn.Dispose()
			End Try

			Return result

		Finally

			' Runs on every exit, including the early security returns made before the hourglass
			' was shown.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

End Class

#End Region

#Region "CacheExpiry"

Public Class CacheExpiry


	Public Shared Sub ExpireProcessRelatedCache()

	End Sub

End Class

#End Region

End Namespace

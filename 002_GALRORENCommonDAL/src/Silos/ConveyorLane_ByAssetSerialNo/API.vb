' Runs usp_ProcessConveyorLane_ByAssetSerialNo for an asset given by serial number, unique
' identifier or conveyor asset ID, and returns the conveyor asset ID the procedure writes back.
' When a web user ID is given, Execute first looks up the user and checks role security. If either
' step fails or grants nothing, it returns a failed result without running the procedure. Messages
' the procedure prints are gathered by a connection event handler into a builder that is attached
' to the result. After the call, CacheExpiry clears the conveyor asset caches whether or not it
' succeeded.
Imports System.Reflection.Emit
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ConveyorLane_ByAssetSerialNo

Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Holds InfoMessage text for the call in progress: Execute replaces it with a new builder on
	''' each run, and Proc_InfoMessage appends to it.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ConveyorLane_ByAssetSerialNo"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' WebUID is used only for the security check and is not sent to the procedure.
	''' </summary>
	Public Function Execute(Optional AssetSerialNo As String = Nothing, Optional UniqueIdentifier As String = Nothing, Optional ConveyorAssetID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As ProcResult

		Dim params As New List(Of SqlParameter)
		Dim UserName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try
			params.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.NVarChar, ParameterDirection.Input, AssetSerialNo))
			params.Add(ParameterHelper.CreateParameter("UniqueIdentifier", SqlDbType.NVarChar, ParameterDirection.Input, UniqueIdentifier))
			params.Add(ParameterHelper.CreateParameter("ConveyorAssetID", SqlDbType.Int, ParameterDirection.InputOutput, ConveyorAssetID))

			Dim pr As New ProcResult
			pr.ProcName = "usp_ProcessConveyorLane_ByAssetSerialNo"
			pr.RootName = "ConveyorLane_ByAssetSerialNo"
			pr.Parameters = params
			pr.ProcType = Enums.ProcType.PROCESS

			' In web mode a call without a user ID is refused: Finalise gets True as its last
			' argument and no query runs.
			If APSV.IsWeb AndAlso WebUID Is Nothing Then
				pr.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return pr
			End If

			If WebUID IsNot Nothing Then
				Dim ci As CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

				If Not ci.Success Then
					pr.Finalise(UserName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
					Return pr
				End If

				' The first row of the user lookup supplies the user name passed to every later
				' Finalise and the role ID checked next.
				UserName = ci.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

				ci = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, ci.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))

				If Not ci.Success Then
					pr.Finalise(UserName, Nothing, ci.ExtendedErrorMessage, Nothing, Nothing, False)
					Return pr
				End If

				' An empty role-security result means the role lacks permission.
				If GeneralHelpers.IsEmpty(ci.Data) Then
					pr.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
					Return pr
				End If
			End If

			APSV.ShowDALHourGlass?.Invoke()
			Dim oConnection As New Connection
			Dim oCommand As New SqlCommand
			Dim ProcStartTicks As Long = Date.Now.Ticks

			_infoMessage = New StringBuilder
			Try

				If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(oConnection.ConnectionError)
				End If

				oCommand.Connection = oConnection.Conn
				oCommand.CommandType = CommandType.StoredProcedure
				oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessConveyorLane_ByAssetSerialNo)
				oCommand.CommandText = pr.ProcName
				oCommand.Parameters.AddRange(params.ToArray)


				' Attached before execution so every message the procedure prints during
				' ExecuteNonQuery is captured.
				AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

				oCommand.ExecuteNonQuery()

				' A DBNull output leaves ReturnValue as Nothing instead of failing the call.
				If oCommand.Parameters("@ConveyorAssetID").Value Is DBNull.Value Then
					pr.ReturnValue = Nothing
				Else
					pr.ReturnValue = CType(oCommand.Parameters("@ConveyorAssetID").Value, Integer?)
				End If


                pr.Finalise(UserName, ProcStartTicks, Nothing, Nothing, Nothing, False)

            Catch SQLEx As SqlException
				pr.Finalise(UserName, ProcStartTicks, Nothing, Nothing, SQLEx, False)
			Catch Ex As Exception
				pr.Finalise(UserName, ProcStartTicks, Nothing, Ex, Nothing, False)
			Finally
				' Messages are attached even on failure, and the handler is detached so the
				' connection keeps no reference to this instance.
				pr.Information = _infoMessage
				If oCommand.Connection IsNot Nothing Then
					RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs after both success and failure.
				CacheExpiry.ExpireProcessRelatedCache()
				If oConnection IsNot Nothing Then oConnection.CloseConn()
				oConnection.Dispose()
			End Try

			Return pr

		Finally
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub


End Class

''' <summary>
''' Clears only the two conveyor asset caches, so their next reads query the database again.
''' </summary>
Public Class CacheExpiry
	Public Shared Sub ExpireProcessRelatedCache()
		APSV.DataLayer.ConveyorAsset.CacheItemList.Clear()
		APSV.DataLayer.ConveyorAsset_List.CacheItemList.Clear()
	End Sub

End Class

End Namespace

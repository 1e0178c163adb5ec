' Runs a processing stored procedure for an optional RepatAssetActionID and returns a ProcResult
' holding the outcome and any informational messages the server sent. Execute subscribes
' Proc_InfoMessage to the connection's InfoMessage event for the duration of the call. Each
' message is collected into a StringBuilder, which is then assigned to result.Information.
' Afterwards, CacheExpiry clears the cached RepatAssetAction and SalesOrderLine lists so later
' reads reload them.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports Azure
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetActionImport_DeleteInvalid

	#Region "API"

	Public Class API

		#Region "State Items Active"

		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
		Friend Property CacheName As String = "RepatAssetActionImport_DeleteInvalid"

		#End Region

		#Region "State Items Inactive"

		''' <summary>
		''' Instance state shared between Execute and Proc_InfoMessage; it is replaced at the start
		''' of each Execute.
		''' </summary>
		Private _infoMessage As StringBuilder

		#End Region

		#Region "State Control"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		#End Region

		#Region "DB Execute (usp_ProcessRepatAssetActionImport_DeleteInvalid)"

		Public Function Execute(
		Optional ByVal RepatAssetActionID? As Integer = Nothing) As ProcResult

			Dim FunctionName As String = Nothing
			Dim params As New List(Of SqlParameter)

			APSV.LastActivityDateTime = DateTime.Now
			Try
				' A Nothing id is still sent as a parameter; the procedure decides what an absent
				' id means.
				params.Add(ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

				Dim result As New ProcResult
				result.ProcName = "usp_ProcessRepatAssetActionImport_DeleteInvalid"
				result.RootName = "RepatAssetActionImport_DeleteInvalid"
				result.Parameters = params
				result.ProcType = Enums.ProcType.PROCESS

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection

				Dim SQLCommand As New SqlCommand
				Dim startTime As Long = Date.Now.Ticks

				' A fresh builder per call keeps messages from one Execute out of the next result.
				_infoMessage = New StringBuilder
				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					SQLCommand.Connection = conn.Conn
					SQLCommand.CommandType = CommandType.StoredProcedure
					SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessRepatAssetActionImport_DeleteInvalid)
					SQLCommand.CommandText = result.ProcName
					SQLCommand.Parameters.AddRange(params.ToArray)

					' Attached only after the connection has opened and been assigned to the
					' command, since the event belongs to that connection.
					AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
					SQLCommand.ExecuteNonQuery()

					result.Finalise(FunctionName, startTime)

				Catch sqlEx As SqlException

					result.Finalise(FunctionName, startTime, Nothing, Nothing, sqlEx)

				Catch ex As Exception

					result.Finalise(FunctionName, startTime, Nothing, ex)

				Finally

					' Set in Finally, so messages received before a failure still reach the
					' result.
					result.Information = _infoMessage

					' If OpenConn failed, SQLCommand.Connection was never assigned and is still
					' Nothing, so removing the handler is skipped.
					If Not SQLCommand.Connection Is Nothing Then
						RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Related caches are cleared whether or not the procedure succeeded.
					Call CacheExpiry.ExpireProcessRelatedCache

					If Not conn Is Nothing Then
						conn.CloseConn()
					End If

					conn.Dispose()

				End Try

				Return result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		#End Region

		#Region "Local Handlers"

		''' <summary>
		''' Appends each server info message as its own line of _infoMessage.
		''' </summary>
		Private Sub Proc_InfoMessage(
			ByVal sender As Object,
			ByVal e As SqlInfoMessageEventArgs)

			_infoMessage.AppendLine(e.Message)

		End Sub

		#End Region

	End Class

	#End Region

	#Region "CacheExpiry"

	''' <summary>
	''' Empties nine cached lists in full: four RepatAssetAction lists and five SalesOrderLine
	''' lists, all reached through APSV.DataLayer.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Recreate this cache if Processed on a map
		''' - The necessary content of this method can be automatically re-created by the GenerateDACs T4 script
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

			'core related tables
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_InvalidImport.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()		'from direct parent RepeatItem within this module
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
			GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()

			'custom related tables

		End Sub

	End Class

	#End Region

End Namespace

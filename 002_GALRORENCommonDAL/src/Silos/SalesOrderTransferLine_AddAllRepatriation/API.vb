' Runs the procedure usp_ProcessSalesOrderTransferLine_AddAllRepatriation with fourteen optional
' filters against the database named by the constructor's credentials, and returns a ProcResult.
' Execute builds the parameters, opens a connection and attaches a handler that gathers server
' messages into a StringBuilder. It then runs the procedure as a non-query and finalises the
' result with the duration or the caught exception. Failures while opening or executing are
' recorded on the ProcResult, not thrown. Cache expiry, connection cleanup and hiding the busy
' indicator run in Finally blocks, so they happen on every outcome.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.Constants
Imports Microsoft.Data

Namespace Silos.SalesOrderTransferLine_AddAllRepatriation
Partial Public Class API

	''' <summary>
	''' Read only when the connection is opened inside Execute.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Recreated at the start of each Execute, so messages from an earlier call never reach a later
	''' ProcResult.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String

	''' <summary>
	''' True only when exactly one cached item has the id. For example, ids {5, 5} give a count of 2
	''' and return False, and an empty list returns False.
	''' </summary>
	Public Default ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
		End Get
	End Property

	''' <summary>
	''' The cache list starts empty, and the cache name is fixed to the procedure's root name.
	''' </summary>
	Public Sub New(appDbCredentials As AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)()
		CacheName = "SalesOrderTransferLine_AddAllRepatriation"
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Every filter is optional, and each one is added under its own name whether it was supplied
	''' or not.
	''' </summary>
	Public Function Execute(Optional AssetModelID? As Integer = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID? As Integer = Nothing, Optional CurrentSalesOrderID? As Integer = Nothing, Optional CurrentServiceContractID? As Integer = Nothing, Optional FilterAssetStatusID? As Integer = Nothing, Optional LocationID? As Integer = Nothing, Optional ManufacturerID? As Integer = Nothing, Optional SalesOrderID? As Integer = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional OwnerClientID? As Integer = Nothing, Optional ConsignmentClientID? As Integer = Nothing, Optional CriticalFailureCategoryID? As Integer = Nothing, Optional HandlingUnitStockLocationName As String = Nothing) As ProcResult

		Dim Parameters As New List(Of SqlParameter)
		Dim ProcResult As ProcResult
		Dim Connection As Connection
		Dim Command As SqlCommand
		Dim DALStartTicks As Long
		Dim UniqueIdentifier As String = Nothing ' Must remain nothing!

		' Stamped before any work, so even a failed call counts as activity.
		APSV.LastActivityDateTime = Date.Now()
		Try

			' Populate the parameters.
			Parameters.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
			Parameters.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
			Parameters.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
			Parameters.Add(ParameterHelper.CreateParameter("CurrentSalesOrderID", SqlDbType.Int, ParameterDirection.Input, CurrentSalesOrderID))
			Parameters.Add(ParameterHelper.CreateParameter("CurrentServiceContractID", SqlDbType.Int, ParameterDirection.Input, CurrentServiceContractID))
			Parameters.Add(ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID))
			Parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			Parameters.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
			Parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			Parameters.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
			Parameters.Add(ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
			Parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
			Parameters.Add(ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID))
			Parameters.Add(ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName))

			ProcResult = New ProcResult() With
				{
					.ProcName = "usp_ProcessSalesOrderTransferLine_AddAllRepatriation",
					.RootName = "SalesOrderTransferLine_AddAllRepatriation",
					.Parameters = Parameters,
					.ProcType = Enums.ProcType.PROCESS
				}
			' The null-conditional call only runs when a handler is set; the outer Finally makes
			' the matching hide call.
			APSV.ShowDALHourGlass?.Invoke()

			Connection = New Connection
			Command = New SqlCommand
			' Ticks are taken before the connection opens, so the reported duration includes the
			' time spent opening it.
			DALStartTicks = Date.Now().Ticks
			_infoMessage = New StringBuilder()
			Try

				' Open the connection.
				If Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					' A failed open becomes a general exception, which the ex2 branch records with
					' the ConnectionError text.
					Throw New Exception(Connection.ConnectionError)
				End If

				' Create the command.
				Command.Connection = Connection.Conn
				Command.CommandType = CommandType.StoredProcedure
				' The timeout is looked up per procedure rather than left at the command default.
				Command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderTransferLine_AddAllRepatriation)
				Command.CommandText = ProcResult.ProcName
				Command.Parameters.AddRange(Parameters.ToArray)

				' Create the information message event handler.
				' Attached before execution so that messages the server sends while the procedure
				' runs are collected.
				AddHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage

				' Execute the procedure.
				Command.ExecuteNonQuery()

				If Not APSV.IsWeb Then
					' Runs only when ExecuteNonQuery returned without an exception, and only for
					' non-web callers.
					APSV.DataLayer.DBWebCacheExpiry.Save(19075)
				End If

				' Finalise the procedure and get the DAL duration.
				ProcResult.Finalise(UniqueIdentifier, DALStartTicks)

			Catch ex1 As SqlException

				' Finalise the procedure and set the SqlProcedureException variable.
				ProcResult.Finalise(UniqueIdentifier, DALStartTicks, , , ex1)

			Catch ex2 As Exception

				' Finalise the procedure and set the GeneralException variable.
				ProcResult.Finalise(UniqueIdentifier, DALStartTicks, , ex2)

			Finally

				' Populate the info message.
				ProcResult.Information = _infoMessage

				' Remove the information message event handler.
				If Command.Connection IsNot Nothing Then
					' Command.Connection is set only after a successful open, so it is still
					' Nothing when opening failed.
					RemoveHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				' Expire the cache for all procedures that can create/update/delete this type of data.
				CacheExpiry.ExpireProcessRelatedCache()

				' Close the connection if it is still open and dispose the connection.
				If Connection IsNot Nothing Then
					Connection.CloseConn()
				End If
				Connection.Dispose()

			End Try
			' Assigned after the inner Try, so the caller receives either success timing or the
			' recorded exception.
			Execute = ProcResult

		Finally
			' Runs even if building the parameters throws, so the busy indicator is never left
			' showing.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Fires during ExecuteNonQuery for each informational message, and each message is appended as
	''' its own line.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub



#Region " Constructor + Private Vars"

#End Region




End Class
End Namespace

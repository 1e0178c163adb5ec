' Runs the stored procedure usp_ProcessSalesOrderLine_ForeignAssetDecision and returns a
' ProcResult describing the outcome. Execute builds nine input parameters, opens a connection with
' the credentials given to the constructor, and executes the procedure without reading rows. While
' it runs, Proc_InfoMessage copies server messages into the _infoMessage field, which Execute
' resets before each run and attaches to the result afterwards. Database and connection errors are
' handed to Finalise rather than thrown, and cleanup always runs.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports System.Text
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ForeignAssetDecision


Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_ForeignAssetDecision"

	''' <summary>
	''' True only when exactly one cached item has this ID, so both no match and duplicate matches
	''' give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' All nine parameters are always added, including those left as Nothing.
	''' </summary>
	Public Function Execute(Optional AssetModelID As Integer? = Nothing,
													Optional AssetTypeID As Integer? = Nothing,
													Optional ConsignmentClientID As Integer? = Nothing,
													Optional ForeignAssetActionTextID As Integer? = Nothing,
													Optional ForeignAssetDecisionID As Integer? = Nothing,
													Optional SalesOrderLineID As Integer? = Nothing,
													Optional ServiceContractID As Integer? = Nothing,
													Optional SuggestedOwnerClientID As Integer? = Nothing,
													Optional CompositeBadgeLabelClientID As Integer? = Nothing
													) As ProcResult


		Dim SParams As New List(Of SqlParameter)
		Dim _responseInfo As String = Nothing
		Dim _result As ProcResult

		GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ForeignAssetActionTextID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetActionTextID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ForeignAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, ForeignAssetDecisionID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SuggestedOwnerClientID", SqlDbType.Int, ParameterDirection.Input, SuggestedOwnerClientID))
			SParams.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompositeBadgeLabelClientID", SqlDbType.Int, ParameterDirection.Input, CompositeBadgeLabelClientID))

			_result = New ProcResult() With {.ProcName = "usp_ProcessSalesOrderLine_ForeignAssetDecision",
																			.RootName = "SalesOrderLine_ForeignAssetDecision",
																			.Parameters = SParams,
																			.ProcType = Enums.ProcType.PROCESS}

			' The outer Finally hides this again even if building the parameters throws, though
			' that exception still reaches the caller because the outer Try has no Catch.
			GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Dim _conn As New Connection()
			Dim _command As New SqlCommand()
			' Tick count at the start, passed to Finalise on every path.
			Dim _start As Long = Date.Now.Ticks

			' A fresh builder for each call, so server messages from an earlier run are not
			' carried into this result.
			_infoMessage = New StringBuilder
			Try

				' A failed open becomes a plain Exception carrying ConnectionError, which the
				' general Catch below records.
				If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(_conn.ConnectionError)
				End If

				_command.Connection = _conn.Conn
				_command.CommandType = CommandType.StoredProcedure
				_command.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_ForeignAssetDecision)
				_command.CommandText = _result.ProcName

				_command.Parameters.AddRange(SParams.ToArray)

				' Attached only after the connection is open; the Finally block detaches it so
				' later calls on this instance do not stack duplicate handlers.
				AddHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage

				_command.ExecuteNonQuery()

				' Runs only outside web mode, and only when ExecuteNonQuery returned without
				' throwing.
				If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20407)
				_result.Finalise(_responseInfo, _start, Nothing, Nothing, Nothing, False)

			Catch ex As SqlException
				' This clause must stay ahead of the general Exception clause, because
				' SqlException derives from Exception and would otherwise never reach its own
				' Finalise argument.
				_result.Finalise(_responseInfo, _start, Nothing, Nothing, ex, False)
			Catch ex As Exception
				_result.Finalise(_responseInfo, _start, Nothing, ex, Nothing, False)
			Finally
				' Server messages are attached whether the call succeeded or failed.
				_result.Information = _infoMessage

				If _command.Connection IsNot Nothing Then
					RemoveHandler _command.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				' Runs on every path, including failures.
				CacheExpiry.ExpireProcessRelatedCache()
				If _conn IsNot Nothing Then _conn.CloseConn()
				_conn.Dispose()
			End Try
		Finally
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

		Return _result
	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		' Each message goes on its own line, in the order the server sends them.
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class

End Namespace

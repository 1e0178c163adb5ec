' Runs the stored procedure usp_ProcessSalesOrderLine_StockLayerStockLocationID and returns its
' outcome as a Framework.ProcResult. Execute builds thirteen parameters, checks the caller's role
' when a WebUID is given, then opens a connection and runs the procedure. It reads back the
' InputOutput SalesOrderLineID and collects server info messages through Proc_InfoMessage into the
' shared _infoMessage builder. Every path after the security checks attaches those messages,
' expires process-related caches and closes the connection.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_StockLayerStockLocationID
Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)

		_appDbCredentials = appDbCredentials

	End Sub

	''' <summary>
	''' Replaced at the start of each database call, filled by Proc_InfoMessage, and handed to
	''' procResult.Information in the Finally block.
	''' </summary>
	Private _infoMessage As Text.StringBuilder

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_StockLayerStockLocationID"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one item has the id, so zero matches and duplicates both give
			' False; for example, two items with id 5 give Count 2 and so False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	''' Every argument is optional, and Nothing values are passed unchanged into CreateParameter.
	''' </summary>
	Public Function Execute(
Optional SalesOrderLineID As Integer? = Nothing,
Optional StockCageStockLocationName As String = Nothing,
Optional StockLayerStockLocationName As String = Nothing,
Optional NoOfCaps As Integer? = Nothing,
Optional CleanAtCheckInYNAnswerID As Integer? = Nothing,
Optional RepairAtCheckInYNAnswerID As Integer? = Nothing,
Optional ReverseRepairYNAnswerID As Integer? = Nothing,
Optional MoreWorkReqYNAnswerID As Integer? = Nothing,
Optional WebUID As Integer? = Nothing,
Optional ScreenConveyorModeID As Integer? = Nothing,
Optional ScreenDeliveryPalletStockLocationID As Integer? = Nothing,
Optional ScreenDispatchOrderID As Integer? = Nothing,
Optional ScreenStockCageStockLocationID As Integer? = Nothing) As Framework.ProcResult


		Dim paramList As New List(Of SqlParameter)
		Dim SPUser As String = Nothing

		' Stamped before any check, so even calls rejected by security count as activity.
		APSV.LastActivityDateTime = Date.Now


		Try

			' InputOutput so the procedure can write a value back; it is read after execution
			' under the name @SalesOrderLineID.
			paramList.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("StockLayerStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLayerStockLocationName))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("NoOfCaps", SqlDbType.Int, ParameterDirection.Input, NoOfCaps))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("CleanAtCheckInYNAnswerID", SqlDbType.Int, ParameterDirection.Input, CleanAtCheckInYNAnswerID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("RepairAtCheckInYNAnswerID", SqlDbType.Int, ParameterDirection.Input, RepairAtCheckInYNAnswerID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("ReverseRepairYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ReverseRepairYNAnswerID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("MoreWorkReqYNAnswerID", SqlDbType.Int, ParameterDirection.Input, MoreWorkReqYNAnswerID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("ScreenConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ScreenConveyorModeID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("ScreenDeliveryPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, ScreenDeliveryPalletStockLocationID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("ScreenDispatchOrderID", SqlDbType.Int, ParameterDirection.Input, ScreenDispatchOrderID))
			paramList.Add(Helpers.ParameterHelper.CreateParameter("ScreenStockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, ScreenStockCageStockLocationID))


			Dim procResult As New Framework.ProcResult With {
.ProcName = "usp_ProcessSalesOrderLine_StockLayerStockLocationID",
.RootName = "SalesOrderLine_StockLayerStockLocationID",
.Parameters = paramList,
.ProcType = Constants.Enums.ProcType.PROCESS
}

			'Security Check
			If APSV.IsWeb AndAlso Not WebUID.HasValue Then
				' A web context without a WebUID is finalised and returned before any user lookup
				' or database call.
				procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return procResult
			End If

			' Callers without a WebUID skip the role check, and SPUser stays Nothing.
			If WebUID.HasValue Then
				Dim itemResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If Not itemResult.Success Then
					procResult.Finalise(SPUser, Nothing, itemResult.ExtendedErrorMessage, Nothing, Nothing, False)
					Return procResult
				End If
				' Takes the user name from the first row of the lookup result.
				SPUser = itemResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

				' Looks up full access for the user's role against entry 523; empty data means no
				' permission.
				itemResult = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, itemResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
				If Not itemResult.Success Then
					procResult.Finalise(SPUser, Nothing, itemResult.ExtendedErrorMessage, Nothing, Nothing, False)
					Return procResult
				End If
				If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(itemResult.Data) Then
					procResult.Finalise(SPUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
					Return procResult
				End If
			End If

			' Shown only after the checks pass, but the outer Finally hides it on every path,
			' early returns included.
			APSV.ShowDALHourGlass?.Invoke()

			Dim conn As New Framework.Connection
			Dim cmd As New SqlCommand
			' Start ticks, passed to Finalise to time the database work.
			Dim databaseTimer = Date.Now.Ticks


			_infoMessage = New Text.StringBuilder
			Try
				' A failed open becomes an exception, so the general Catch below finalises it.
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_StockLayerStockLocationID)
				cmd.CommandText = procResult.ProcName
				cmd.Parameters.AddRange(paramList.ToArray)

				' Attached before execution so messages raised while the procedure runs land in
				' _infoMessage.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()

				' DBNull maps to Nothing rather than being stored as a value.
				If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then
					procResult.ReturnValue = Nothing
				Else
					procResult.ReturnValue = cmd.Parameters("@SalesOrderLineID").Value
				End If

				If Not APSV.IsWeb Then
					APSV.DataLayer.DBWebCacheExpiry.Save(17880)
				End If

				procResult.Finalise(SPUser, databaseTimer)

			Catch sqlEx As SqlException
				' SQL errors go into their own Finalise slot, apart from other exceptions.
				procResult.Finalise(SPUser, databaseTimer, Nothing, Nothing, sqlEx)

			Catch ex As Exception
				procResult.Finalise(SPUser, databaseTimer, Nothing, ex)

			Finally

				' Info messages are attached whether the call succeeded or failed.
				procResult.Information = _infoMessage

				If cmd.Connection IsNot Nothing Then
					' Detaching stops the connection from keeping a reference to this instance's
					' handler.
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If

				' Runs on success and failure alike, after any database attempt.
				CacheExpiry.ExpireProcessRelatedCache()

				If Not conn Is Nothing Then
					conn.CloseConn()
				End If
				conn.Dispose()

			End Try

			Return procResult

		Finally

			' Also runs for the early security returns, where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

	''' <summary>
	''' Appends one line per server message for the current call.
	''' </summary>
	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub


End Class
End Namespace

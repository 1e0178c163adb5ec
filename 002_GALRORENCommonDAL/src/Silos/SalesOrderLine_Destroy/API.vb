Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_Destroy
	''' <summary>
	''' Runs usp_ProcessSalesOrderLine_Destroy to mark a sales order line as destroyed, or to undo
	''' it when Undo is True.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Private _infoMessage As Text.StringBuilder

		Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_Destroy"

		Public Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this id. Two items sharing an id give
				' False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' An omitted Undo or IsIgnoreDestructionLocked is passed as False, since Nothing converts
		''' to False for a Boolean.
		''' </summary>
		Public Function Execute(Optional SalesOrderLineID? As Integer = Nothing, Optional Undo As Boolean = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional IsIgnoreDestructionLocked As Boolean = Nothing, Optional SIMIMEINo As String = Nothing, Optional SIMRecoveredYNAnswerID? As Integer = Nothing) As ProcResult


			'**********************************************************************************************************
			'* Parameter needs to be declared as a List in case it is called in Txn processing
			'**********************************************************************************************************
			Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
			'*******************
			'* Must be declared
			'*******************
			Dim oError As String = Nothing


			'**********************************************************************************************************
			'* Note that LastActivityDateTime would have already been set in SalesOrderLine_Destroy_ByXXX() to
			'* determine how to identify the sales order from which to destroy the line. If this method is called
			'* directly, then set it here
			'**********************************************************************************************************
			APSV.LastActivityDateTime = Date.Now

			Try
				parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
				parameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
				parameters.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))
				parameters.Add(ParameterHelper.CreateParameter("IsIgnoreDestructionLocked", SqlDbType.Bit, ParameterDirection.Input, IsIgnoreDestructionLocked))
				parameters.Add(ParameterHelper.CreateParameter("SIMIMEINo", SqlDbType.VarChar, ParameterDirection.Input, SIMIMEINo))
				parameters.Add(ParameterHelper.CreateParameter("SIMRecoveredYNAnswerID", SqlDbType.Int, ParameterDirection.Input, SIMRecoveredYNAnswerID))

				Dim ProcResult As New Framework.ProcResult With {
					.ProcName = "usp_ProcessSalesOrderLine_Destroy",
					.RootName = "SalesOrderLine_Destroy",
					.Parameters = parameters,
					.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
				}

				'***************************************************************************************
				'* Only show hour glass if being executed in BL (ie not during calls to Txn processing)
				'***************************************************************************************
				APSV.ShowDALHourGlass?.Invoke

				Dim dbConnection As New Framework.Connection
				Dim command As New SqlCommand

				' The start tick count goes to Finalise so the result can record how long the call
				' took.
				Dim processStarted As Long = Date.Now.Ticks

				_infoMessage = New Text.StringBuilder
				' Failures are recorded on ProcResult through Finalise rather than thrown, so
				' callers must check the returned result.
				Try
					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dbConnection.ConnectionError)
					End If

					command.Connection = dbConnection.Conn
					command.CommandType = CommandType.StoredProcedure
					' The same key, 16425, is used below for the web cache expiry.
					command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_Destroy)
					command.CommandText = ProcResult.ProcName
					command.Parameters.AddRange(parameters.ToArray)

					'**********************************************************************************************************
					'* The Processes subform requires int, string & required values only to populate Back End processes. Any
					'* information messages returned from a proc execution therefore need to be returned in this code
					'* segment as both an error and a string, the latter enabling parsing by the calling code
					'**********************************************************************************************************
					' The handler must be attached before ExecuteNonQuery, or messages raised
					' during the proc are lost.
					AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
					command.ExecuteNonQuery()

					' Web cache rows for this process are expired only when not running as web.
					If Not APSV.IsWeb Then
						'*****************************************************************
						'* Expire web cache data related to this process
						'*****************************************************************
						APSV.DataLayer.DBWebCacheExpiry.Save(16425)
					End If
					ProcResult.Finalise(oError, processStarted)

				Catch ex As SqlException
					ProcResult.Finalise(oError, processStarted, Nothing, Nothing, ex)
				Catch ex As Exception
					ProcResult.Finalise(oError, processStarted, Nothing, ex)
				Finally
					'********************************************************
					'* Return info messages to original details
					'********************************************************
					ProcResult.Information = _infoMessage

					' If OpenConn failed, Connection was never assigned, and RemoveHandler on
					' Nothing would throw inside Finally.
					If Not command.Connection Is Nothing Then
						RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' This runs on success and failure alike, so a partly applied change still
					' expires related cache.
					CacheExpiry.ExpireProcessRelatedCache

					dbConnection?.CloseConn
					dbConnection.Dispose
				End Try

				' The result is returned whether the call succeeded or failed. Information is set
				' in Finally, so messages raised before a failure are kept.
				Execute = ProcResult

			Finally
				' This outer Finally hides the hourglass even if building the parameters throws.
				APSV.HideDALHourGlass?.Invoke
			End Try

		End Function

		''' <summary>
		''' Each server message goes on its own line so the caller can parse them one by one.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace

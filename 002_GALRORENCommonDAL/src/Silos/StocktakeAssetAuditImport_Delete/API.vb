' Runs the stocktake asset audit import deletion procedure for one stocktake and reports the
' outcome as a ProcResult rather than throwing. Execute opens a connection and collects server
' info messages through Proc_InfoMessage while the procedure runs. Outside the web host it also
' saves a web cache expiry, and it finalises the result on both success and failure. Whatever the
' outcome, it then clears the related stocktake caches through CacheExpiry.
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.StocktakeAssetAuditImport_Delete
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	''' <summary>
	''' Reset at the start of each Execute call and filled by Proc_InfoMessage, then handed to
	''' ProcResult.Information.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "StocktakeAssetAuditImport_Delete"

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one entry has the id; duplicate ids read as not cached.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return ((From item In CacheItemList Where item.CacheItemID = id).Count = 1)
		End Get
	End Property

	Public Function [Execute](Optional StocktakeID As Integer? = Nothing) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim APIAuditDesc As String = Nothing

		APSV.LastActivityDateTime = Date.Now
		Try
			'Add parameters
			parameters.Add(ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID))

			'Setup Process Result
			Dim procResult = New ProcResult() With {
				.ProcName = "usp_ProcessStocktakeAssetAuditImport_Delete",
				.RootName = "StocktakeAssetAuditImport_Delete",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.PROCESS
			}

			'Process Deletion
			APSV.ShowDALHourGlass?.Invoke()
			Dim dbConnection As New Connection
			Dim SQLCommand As New SqlCommand
			Dim procStartTime As Long = Date.Now.Ticks
			_infoMessage = New StringBuilder
			Try
				If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(dbConnection.ConnectionError)
				End If
				SQLCommand.Connection = dbConnection.Conn
				SQLCommand.CommandType = CommandType.StoredProcedure
				SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStocktakeAssetAuditImport_Delete)
				SQLCommand.CommandText = procResult.ProcName
				SQLCommand.Parameters.AddRange(parameters.ToArray())

				' Info messages the server sends on this connection during the call, such as PRINT
				' output, are appended to _infoMessage.
				AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

				SQLCommand.ExecuteNonQuery()

				'Save the web cache expiry
				If Not APSV.IsWeb Then
					' The number is passed as is; this save is skipped when running as web.
					APSV.DataLayer.DBWebCacheExpiry.Save(21341)
				End If

				procResult.Finalise(APIAuditDesc, procStartTime)

			Catch sqlEx As SqlException
				' SQL errors and other errors fill different optional arguments of Finalise, and
				' the caller gets a result instead of an exception.
				procResult.Finalise(APIAuditDesc, procStartTime, , , sqlEx)
			Catch ex As Exception
				procResult.Finalise(APIAuditDesc, procStartTime, , ex)
			Finally
				procResult.Information = _infoMessage
				' If OpenConn failed, the exception came before Connection was set, so there is no
				' handler to remove.
				If SQLCommand.Connection IsNot Nothing Then
					RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' This runs even after a failure and clears the six stocktake-related caches
				' listed in CacheExpiry.
				CacheExpiry.ExpireProcessRelatedCache()
				dbConnection?.CloseConn()
				dbConnection.Dispose()
			End Try
			Return procResult
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace

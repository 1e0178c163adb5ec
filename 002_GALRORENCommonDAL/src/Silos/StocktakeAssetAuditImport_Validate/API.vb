' Runs the stocktake asset audit import validation procedure for one stocktake and reports the
' outcome as a ProcResult. Execute opens a connection, captures server info messages through
' Proc_InfoMessage while the procedure runs, and finalises the result on success or failure.
' Unlike the two deletion APIs, it saves no web cache expiry. Its CacheExpiry call has an empty
' body, so no caches are cleared.
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.StocktakeAssetAuditImport_Validate
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	''' <summary>
	''' Started fresh on each Execute call and appended to by Proc_InfoMessage; its text ends up in
	''' ProcResult.Information.
	''' </summary>
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "StocktakeAssetAuditImport_Validate"

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one entry carries the id.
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
				.ProcName = "usp_ProcessStocktakeAssetAuditImport_Validate",
				.RootName = "StocktakeAssetAuditImport_Validate",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.PROCESS
			}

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
				SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStocktakeAssetAuditImport_Validate)
				SQLCommand.CommandText = procResult.ProcName
				SQLCommand.Parameters.AddRange(parameters.ToArray())

				' Server info messages raised during the procedure, such as PRINT output, are
				' appended to _infoMessage while the handler is attached.
				AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

				SQLCommand.ExecuteNonQuery()

				procResult.Finalise(APIAuditDesc, procStartTime)

			Catch sqlEx As SqlException
				' Both catches turn the exception into a finalised result, so Execute returns
				' normally after any failure.
				procResult.Finalise(APIAuditDesc, procStartTime, , , sqlEx)
			Catch ex As Exception
				procResult.Finalise(APIAuditDesc, procStartTime, , ex)
			Finally
				procResult.Information = _infoMessage
				' Skipped when OpenConn failed, because the throw comes before Connection is
				' assigned.
				If SQLCommand.Connection IsNot Nothing Then
					RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' The CacheExpiry in this namespace has an empty body, so this call clears
				' nothing.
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

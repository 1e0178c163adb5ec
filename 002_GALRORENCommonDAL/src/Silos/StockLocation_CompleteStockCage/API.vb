' Runs the stored procedure usp_ProcessStockLocation_CompleteStockCage for a location ID and a
' cage location name, and returns a ProcResult with its timing, errors and server info messages.
' Execute builds the parameters and opens a connection with the stored credentials. It routes the
' connection's InfoMessage events into a per-call buffer, then runs the procedure without reading
' rows. Afterwards it expires process-related cache, and the hourglass callbacks bracket the whole
' call.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_CompleteStockCage

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Replaced at the start of each Execute call and filled by Proc_InfoMessage; the result
	''' receives it in the Finally block.
	''' </summary>
	Private _infoMessage As StringBuilder

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#Region "Result Caching"

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_CompleteStockCage"

#End Region

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one item has the ID, so both none and duplicates give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function Execute(Optional LocationID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing) As ProcResult
		Dim prms As New List(Of SqlParameter)
		' This local hides the CacheName property and stays Nothing, so every Finalise call here
		' gets Nothing.
		Dim CacheName As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			prms.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			prms.Add(ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName))

			Dim result As New ProcResult With {
					.ProcName = "usp_ProcessStockLocation_CompleteStockCage",
					.RootName = "StockLocation_CompleteStockCage",
					.Parameters = prms,
					.ProcType = Enums.ProcType.PROCESS
			}

			APSV.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection
			Dim cmd As New SqlCommand
			Dim thisStartTicks As Long = DateTime.Now.Ticks
			_infoMessage = New StringBuilder
			Try
				' A failed open throws, and the general handler below records the error in the
				' result instead of raising it.
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_CompleteStockCage)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(prms.ToArray)

				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()

				If Not APSV.IsWeb Then
					APSV.DataLayer.DBWebCacheExpiry.Save(20482)
				End If

				result.Finalise(CacheName, thisStartTicks)

			Catch ex As SqlException
				' SQL errors and other errors fill different Finalise arguments.
				result.Finalise(CacheName, thisStartTicks, Nothing, Nothing, ex)
			Catch ex As Exception
				result.Finalise(CacheName, thisStartTicks, Nothing, ex, Nothing)
			Finally
				result.Information = _infoMessage
				' The handler is detached before closing, so the connection stops calling back
				' into this instance.
				If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				CacheExpiry.ExpireProcessRelatedCache()
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Return result
		Finally
			' This is an outer Finally, so the hourglass is hidden even if building the parameters
			' throws.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class

End Namespace

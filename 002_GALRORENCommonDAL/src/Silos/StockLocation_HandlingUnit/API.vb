' Runs a stored procedure that reads stock-location handling-unit rows, caches each result in
' memory, and runs another stored procedure that saves a location's active flag. Get first drops
' expired cache entries, then looks for a cached entry matching the requested StockLocationID, and
' only queries the database when none matches. A fresh result is cut to a row limit and added to
' CacheItemList for later calls. Save sends its parameters, reads the returned ID and then calls
' the cache-expiry helpers. Both methods record activity time and show the hourglass callback,
' then hide it again in a Finally block.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_HandlingUnit

	Public Class API

#Region "Cache"

		''' <summary>
		''' Thread-safe store of previous Get results; Get removes expired entries from it and adds
		''' new ones.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "StockLocation_HandlingUnit"

		''' <summary>
		''' Default property, so api(id) works; it is True only when exactly one entry has that ID,
		''' so zero or duplicate matches both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "Private Members"

		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Constructors"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region "Methods"

		Public Function [Get](Optional StockLocationID As Integer? = Nothing) As CacheItem
			Dim result As New CacheItem(StockLocationID) With {.ProcName = "usp_GetStockLocation_HandlingUnit", .RootName = "StockLocation_HandlingUnit", .RootDisplayName = "StockLocation_HandlingUnit"}
			Dim msg As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				' The loop count is fixed at the start. Each pass takes one item and puts it back
				' only if it has not expired, so one cycle through the list drops stale entries.
				For i As Integer = 1 To CacheItemList.Count
					Dim expiredItem As CacheItem = Nothing
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
				Next

				' Entries are checked latest-expiry first, so the newest cached match wins. In
				' both branches an entry is used only when its StockLocationID matches exactly.
				For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					If cachedItem.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(cachedItem.StockLocationID, StockLocationID) Then
							Continue For
						End If
						result = cachedItem
						Exit For
					Else
						If GeneralHelpers.ExactMatch(cachedItem.StockLocationID, StockLocationID) Then
							result = cachedItem
							Exit For
						End If
					End If
				Next

				' No cached match was found. The new entry gets a tick-based ID, and its timeout,
				' expiry and row limit come from per-procedure settings.
				If result.MasterData Is Nothing Then
					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnit)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnit)
					result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnit)
					Dim proc As New Connection
					Dim sqlCommand As SqlClient.SqlCommand
					Dim dataAdapter As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim starttime As Long = DateTime.Now.Ticks
					result.Parameters = result.SQLParameters
					Try
						APSV.ShowDALHourGlass?.Invoke()
						If proc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							sqlCommand = New SqlClient.SqlCommand With {.Connection = proc.Conn,
											.CommandType = CommandType.StoredProcedure,
											.CommandTimeout = result.QueryTimeout,
											.CommandText = result.ProcName}
							sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)
							dataAdapter.SelectCommand = sqlCommand
							dt.BeginLoadData()
							dataAdapter.Fill(dt)
							dt.EndLoadData()
							' For example, with MaxRows 500 and 612 rows returned, IsMaxRows
							' becomes True and only the first 500 rows are kept.
							Dim rowCount As Integer = dt.Rows.Count
							'if the max rowcount has been exceeded, remove the additional rows and set the flag
							If rowCount > result.MaxRows Then
								result.IsMaxRows = True
								dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
							End If
							result.MasterData = dt
							' The entry is cached only after a successful fill, so failed queries
							' are never reused.
							CacheItemList.Add(result)
							result.Finalise(msg, starttime, Nothing, Nothing, Nothing, False)
						Else
							Throw New Exception(proc.ConnectionError)
						End If
					Catch ex As SqlClient.SqlException
						result.Finalise(msg, starttime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						result.Finalise(msg, starttime, Nothing, ex, Nothing, False)
					Finally
						If proc IsNot Nothing Then proc.CloseConn()
						proc.Dispose()
						dataAdapter.Dispose()
					End Try

					' A failed result returns at once and skips the max-rows handler; the outer
					' Finally still hides the hourglass.
					If Not result.Success Then Return result
				End If

				' Runs for cached and fresh results alike, so reusing a truncated cached entry
				' raises the handler again.
				If result.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(result)
				End If

				Return result

			Finally

				APSV.HideDALHourGlass?.Invoke()

			End Try
		End Function

		''' <summary>
		''' StockLocationID is sent as InputOutput, and the value the procedure writes back becomes
		''' ReturnValue.
		''' </summary>
		Public Function Save(IsActive As Boolean, StockLocationID As Integer?) As ProcResult

			Dim SqlParams As New List(Of SqlClient.SqlParameter)
			Dim msg As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				SqlParams.Add(ParameterHelper.CreateParameter("IsActive", System.Data.SqlDbType.Bit, ParameterDirection.Input, IsActive))
				SqlParams.Add(ParameterHelper.CreateParameter("StockLocationID", System.Data.SqlDbType.Int, ParameterDirection.InputOutput, StockLocationID))

				Dim result As New ProcResult With {.ProcName = "usp_SaveStockLocation_HandlingUnit",
					.RootName = "StockLocation_HandlingUnit",
					.Parameters = SqlParams,
					.ProcType = Constants.Enums.ProcType.SAVE}

				APSV.ShowDALHourGlass?.Invoke()

				Dim proc As New Connection

				Dim sqlCommand As SqlClient.SqlCommand
				Dim starttime As Long = DateTime.Now.Ticks
				Try
					If proc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						sqlCommand = New SqlClient.SqlCommand With {.Connection = proc.Conn,
									.CommandType = CommandType.StoredProcedure,
									.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockLocation_HandlingUnit),
									.CommandText = result.ProcName}
						sqlCommand.Parameters.AddRange(SqlParams.ToArray)
						sqlCommand.ExecuteNonQuery()
						' A DBNull output throws here; the general catch then finalises the result
						' as failed.
						If sqlCommand.Parameters("@StockLocationID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for StockLocationID")
						Else
							result.ReturnValue = CType(sqlCommand.Parameters("@StockLocationID").Value, Integer?)
						End If
						If Not APSV.IsWeb Then
							APSV.DataLayer.DBWebCacheExpiry.Save(20234)
						End If
						result.Finalise(msg, starttime, Nothing, Nothing, Nothing, False)
					Else
						Throw New Exception(proc.ConnectionError)
					End If
				Catch ex As SqlClient.SqlException
					result.Finalise(msg, starttime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(msg, starttime, Nothing, ex, Nothing, False)
				Finally
					' Cache expiry runs in Finally, so it happens whether the save succeeded or
					' failed.
					CacheExpiry.ExpireSaveRelatedCache()
					If proc IsNot Nothing Then proc.CloseConn()
					proc.Dispose()
				End Try

				Return result

			Finally
				' Hides the hourglass on every exit, including when parameter creation throws
				' before it was shown.
				APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

#End Region

	End Class

End Namespace

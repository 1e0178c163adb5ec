' Reads the destruction list for a stock location name through a stored procedure and keeps each
' result in an in-memory list of cache items. Get first drops expired items, then looks for the
' newest item matching the name. It runs the query only when no match was found, trims the rows to
' the configured maximum and adds the new item to the list. Hourglass callbacks bracket the call,
' and a truncated result, fresh or cached, is passed to the max-rows handler.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_OperativeDestructionList

	Public Class API

		''' <summary>
		''' Every connection this instance opens uses these credentials.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Shared by all Get calls on this instance; TryTake and Add let the purge loop rotate
		''' items through it.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_OperativeDestructionList"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one item carries the id, so two items created in the same
				' tick would report False.
				Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional StockCageStockLocationName As String = Nothing) As CacheItem

			' Starts without master data; if no cached item matches, this is the object that gets
			' filled and cached.
			Dim result As New CacheItem(StockCageStockLocationName) With {
				.ProcName = "usp_GetSalesOrderLine_OperativeDestructionList",
				.RootName = "SalesOrderLine_OperativeDestructionList",
				.RootDisplayName = "SalesOrderLine_OperativeDestructionList"
			}
			' Never assigned here, so Finalise always receives Nothing.
			Dim connectionString As String = Nothing

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				'-----------------------------
				'Check to see if stale cache items need clearing
				'-----------------------------

				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					' The loop bound is read once, so each item is taken once and re-added only if
					' still live: three items with one expired leave two after the pass.
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				'-----------------------------
				'Find the most recent cache item matching the token that we just may have
				'-----------------------------

				For Each item In Me.CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)
					' Truncated items match only through the ExactMatch helper; other items match
					' on VB string equality, where Nothing and an empty string are equal.
					If item.IsMaxRows = True Then
						If Common.Helpers.GeneralHelpers.ExactMatch(item.StockCageStockLocationName, StockCageStockLocationName) Then
							Result = item
							Exit For
						End If
					Else
						If item.StockCageStockLocationName = StockCageStockLocationName Then
							Result = item
							Exit For
						End If
					End If
				Next


				'-----------------------------
				'Did we find a cache item that hadn't expired, or do we need to get a brand new cache item, either way we do we need to retrieve the master data
				'-----------------------------

				If result.MasterData Is Nothing Then

					' Creation time in ticks serves as the id that CacheExists looks up.
					result.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row cap come from per-procedure settings on the data
					' layer.
					result.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeDestructionList)
					result.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeDestructionList)
					result.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeDestructionList)

					Dim conn As New Framework.Connection
					Dim sqlCommand As SqlClient.SqlCommand
					Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
					Dim masterData As New DataTable

					Dim ProcStartTimeTicks As Long = Date.Now.Ticks

					' SQLParameters builds a new list on each read, so this list and the one added
					' to the command hold different parameter objects.
					result.Parameters = result.SQLParameters

					Try

						Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

						If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

							sqlCommand = New SqlClient.SqlCommand With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = result.QueryTimeout,
								.CommandText = result.ProcName
							}
							sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)
							sqlDataAdapter.SelectCommand = sqlCommand

							masterData.BeginLoadData()
							sqlDataAdapter.Fill(masterData)
							masterData.EndLoadData()

							Dim rowCount As Integer = masterData.Rows.Count
							' With MaxRows 500, 501 rows set the flag and keep the first 500;
							' exactly 500 rows are not flagged.
							Dim isMaxRows = rowCount > result.MaxRows

							If isMaxRows Then

								result.IsMaxRows = True
								masterData = masterData.AsEnumerable.Take(result.MaxRows).CopyToDataTable

							End If

							result.MasterData = masterData
							' Only a successful fill reaches the cache, and it is added before
							' Finalise runs.
							CacheItemList.Add(result)

							result.Finalise(connectionString, ProcStartTimeTicks)

						Else

							' A failed open becomes a general exception, recorded by the handler
							' below.
							Throw New Exception(conn.ConnectionError)

						End If

					Catch excSQL As SqlClient.SqlException

						' Errors are recorded on the result rather than rethrown to the caller.
						result.Finalise(connectionString, ProcStartTimeTicks, sqlException:=excSQL)

					Catch exc As Exception

						result.Finalise(connectionString, ProcStartTimeTicks, exception:=exc)

					Finally
						conn.CloseConn()
						conn.Dispose()
						sqlDataAdapter.Dispose()
					End Try

					' A failed result returns here without max-rows handling and was never cached.
					If result.Success = False Then

						Return result

					End If

				End If

				' Runs for both cached and freshly queried results.
				If result.IsMaxRows Then

					Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)

				End If

				Return result

			Finally

				' Runs on every exit, including the early return for a failed query.
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function


	End Class

End Namespace

' Serves the stock location validation data from an in-memory cache and loads it from the database
' only on a miss. Get first purges expired entries from CacheItemList, then reuses the entry with
' the latest expiry. Only when no entry is left does it run the stored procedure, cap the rows at
' MaxRows, cache the result and finalise it. CacheExists lets callers test whether a given entry
' is still held.
Imports System.Collections.Generic
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace Silos.StockLocation_Validate
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	''' <summary>
	''' Shared by Get and CacheExists; entries stay here until a later Get finds their
	''' ExpiryDateTime has passed.
	''' </summary>
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_Validate"

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one entry has the id, so duplicate ids read as not cached.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return ((From item In CacheItemList Where item.CacheItemID = id).Count = 1)
		End Get
	End Property

	Public Function [Get]() As CacheItem
		Dim item As New CacheItem
		item.ProcName = "usp_GetStockLocation_Validate"
		item.RootName = "StockLocation_Validate"
		item.RootDisplayName = "StockLocation_Validate"

		Dim APIAuditDesc As String = Nothing

		APSV.LastActivityDateTime = Date.Now
		Try
			'Remove any items based on expirydatetime.
			For i As Integer = 1 To CacheItemList.Count
				Dim removeItem As CacheItem = Nothing
				' Count is read once when the loop starts, and each pass takes one entry and puts
				' it back only if it has not expired; with three entries and one expired, two
				' remain.
				If CacheItemList.TryTake(removeItem) AndAlso removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
			Next

			' The entry with the latest expiry becomes the result, replacing the item built above
			' whenever any entry exists.
			For Each cacheItm In CacheItemList.OrderByDescending(Function(f) f.ExpiryDateTime)
				item = cacheItm
				Exit For
			Next

			' A cached entry already carries MasterData, so this branch runs only on a miss.
			If item.MasterData Is Nothing Then
				' The current tick count becomes the new entry's id, which CacheExists matches
				' against.
				item.CacheItemID = Date.Now.Ticks

				item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_Validate)
				item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_Validate)
				item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_Validate)
				Dim dbConnection As New Connection
				Dim SQLCommand As Microsoft.Data.SqlClient.SqlCommand
				Dim SQLAdaptor As New Microsoft.Data.SqlClient.SqlDataAdapter
				Dim DT As New DataTable
				Dim ProcStartTime As Long = Date.Now.Ticks
				'Pass parameters

				item.Parameters = item.SQLParameters

				Try
					'Get Client Master Data
					APSV.ShowDALHourGlass?.Invoke()
					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dbConnection.ConnectionError)
					End If

					SQLCommand = New Microsoft.Data.SqlClient.SqlCommand With {
					.Connection = dbConnection.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = item.QueryTimeout,
					.CommandText = item.ProcName
				}

					' SQLParameters builds a new empty list on each read, so the procedure runs
					' with no parameters.
					SQLCommand.Parameters.AddRange(item.SQLParameters.ToArray())

					SQLAdaptor.SelectCommand = SQLCommand
					DT.BeginLoadData()
					SQLAdaptor.Fill(DT)
					DT.EndLoadData()

					'Cut any rows over maximum rows.
					Dim rowCount As Integer = DT.Rows.Count
					' When MaxRows is Nothing this comparison is not True and no rows are cut;
					' with 1,500 rows and MaxRows 1,000, IsMaxRows is set and the first 1,000 rows
					' are kept.
					If rowCount > item.MaxRows Then
						item.IsMaxRows = True
						DT = DT.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
					End If

					' The entry is cached only after the fill succeeds; an exception before this
					' point leaves the cache unchanged.
					item.MasterData = DT

					'Add Client Data to cache
					CacheItemList.Add(item)

					item.Finalise(APIAuditDesc, ProcStartTime)

				Catch sqlEx As Microsoft.Data.SqlClient.SqlException
					item.Finalise(APIAuditDesc, ProcStartTime, , , sqlEx)
				Catch ex As Exception
					item.Finalise(APIAuditDesc, ProcStartTime, , ex)
				Finally
					dbConnection?.CloseConn()
					dbConnection.Dispose()
					SQLAdaptor.Dispose()
				End Try
				' A failed load returns here, before the max-rows handler runs.
				If Not item.Success Then
					Return item
				End If
			End If
			' This also runs on cache hits, because a cached entry keeps its IsMaxRows flag.
			If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
			Return item
		Finally
			' The hourglass is shown only on a miss, but it is hidden on every exit.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace

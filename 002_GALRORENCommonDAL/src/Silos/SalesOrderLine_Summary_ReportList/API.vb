' Keeps results of a ten-filter summary procedure in memory and answers repeat requests from them
' until they expire. API.Get builds a CacheItem key from all ten filters, drops expired entries
' and searches the rest, newest expiry first. On a miss it runs the procedure, trims the table to
' the configured row limit and stores it. Every result that is returned, from the cache or fresh,
' goes through ApplyLinq with AssetModelID and AssetTypeID. CacheItemList is shared by all calls
' on one API instance.
Namespace Silos.SalesOrderLine_Summary_ReportList

	Public Class API

		Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

		Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

			_appDbCredentials = appDbCredentials

		End Sub

		''' <summary>
		''' The default backing is a ConcurrentQueue, so the purge loop's take-then-add cycles
		''' through entries in order, oldest first.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "SalesOrderLine_Summary_ReportList"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry carries this ID. IDs are Date.Now.Ticks taken
				' at fetch time.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](
		  Optional AssetModelID As Integer? = Nothing,
		  Optional AssetTypeID As Integer? = Nothing,
		  Optional ConsignmentClientID As Integer? = Nothing,
		  Optional ActualDeliveryDateFrom As Date? = Nothing,
		  Optional ActualDeliveryDateTo As Date? = Nothing,
		  Optional CheckedInDateFrom As Date? = Nothing,
		  Optional CheckedInDateTo As Date? = Nothing,
		  Optional FilterSalesOrderID As Integer? = Nothing,
		  Optional FilterServiceContractID As Integer? = Nothing,
		  Optional FilterServiceTypeID As Integer? = Nothing
		) As CacheItem

			'Set up the cache key
			Dim cacheKey As New CacheItem(AssetModelID, AssetTypeID, ConsignmentClientID, ActualDeliveryDateFrom, ActualDeliveryDateTo, CheckedInDateFrom, CheckedInDateTo, FilterSalesOrderID, FilterServiceContractID, FilterServiceTypeID)
			cacheKey.ProcName = "usp_GetSalesOrderLine_Summary_ReportList"
			cacheKey.RootName = "SalesOrderLine_Summary_ReportList"
			cacheKey.RootDisplayName = "SalesOrderLine_Summary_ReportList"

			Const errMessage As String = Nothing
			GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
			Try

				'Remove expired items.
				For i As Integer = 1 To CacheItemList.Count
					Dim expiredItem As CacheItem = Nothing
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
				Next

				'Look for latest cached data to return.
				For Each cachedItem In CacheItemList.OrderByDescending(
			  Function(item) item.ExpiryDateTime
			  )

					' A truncated entry lacks rows beyond MaxRows, so it is reused only when all
					' ten filters match exactly.
					If cachedItem.IsMaxRows Then
						'Get the most recent item from the cache storing max rows.
						If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateFrom, ActualDeliveryDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateTo, ActualDeliveryDateTo) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateFrom, CheckedInDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateTo, CheckedInDateTo) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterSalesOrderID, FilterSalesOrderID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterServiceContractID, FilterServiceContractID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterServiceTypeID, FilterServiceTypeID) Then
							cacheKey = cachedItem
							Exit For
						End If
					Else
						'Otherwise, if this is not a MaxRows request, then return the most recent result.
						If (Not cachedItem.AssetModelID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID)) AndAlso (Not cachedItem.AssetTypeID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID)) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateFrom, ActualDeliveryDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateTo, ActualDeliveryDateTo) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateFrom, CheckedInDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateTo, CheckedInDateTo) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterSalesOrderID, FilterSalesOrderID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterServiceContractID, FilterServiceContractID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterServiceTypeID, FilterServiceTypeID) Then
							' A complete entry stored without AssetModelID or AssetTypeID matches
							' any requested value for that field, because ApplyLinq later receives
							' the requested pair. Example: an entry with AssetModelID Nothing
							' serves a request for AssetModelID 7 when the other nine filters
							' match.
							cacheKey = cachedItem
							Exit For
						End If
					End If
				Next

				'Get data for cache item if no existing data in cache.
				If cacheKey.MasterData Is Nothing Then

					'Set default cachekey parameters.
					cacheKey.CacheItemID = Date.Now.Ticks
					' Only a new key reaches this block, because entries get MasterData before
					' they are added to the list.
					cacheKey.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Summary_ReportList)
					cacheKey.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Summary_ReportList)
					cacheKey.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Summary_ReportList)

					'Retrieve data from database with C/P DALReaderSub.
					Dim conn As New GALROREN.Common.DAL.Framework.Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim tbl As New DataTable
					Dim timeStart As Long = Date.Now.Ticks
					' Every read of SQLParameters creates new parameter objects, so this stored
					' list and the command's parameters below never share an instance.
					cacheKey.Parameters = cacheKey.SQLParameters
					Try

						' The hourglass is shown only when the database is queried; the outer
						' Finally hides it on every call.
						If GALROREN.Common.Helpers.APSV.ShowDALHourGlass IsNot Nothing Then
							GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()
						End If

						'Connect
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							' A failed open is turned into an exception and recorded by the
							' general catch.
							Throw New Exception(conn.ConnectionError)
						End If
						cmd = New Microsoft.Data.SqlClient.SqlCommand With {
						  .Connection = conn.Conn,
						  .CommandType = CommandType.StoredProcedure,
						  .CommandTimeout = cacheKey.QueryTimeout,
						  .CommandText = cacheKey.ProcName
						}

						'Parameters
						cmd.Parameters.AddRange(cacheKey.SQLParameters.ToArray)

						'Execute
						adp.SelectCommand = cmd
						' BeginLoadData suspends notifications, index upkeep and constraints
						' during Fill; EndLoadData restores them.
						tbl.BeginLoadData()
						adp.Fill(tbl)
						tbl.EndLoadData()

						'Handle max rows
						Dim rowCount As Integer = tbl.Rows.Count
						' A MaxRows of Nothing makes this comparison Nothing, which counts as
						' False. Example: a limit of 1000 and 1500 rows sets IsMaxRows and keeps
						' rows 1 to 1000.
						If rowCount > cacheKey.MaxRows Then
							cacheKey.IsMaxRows = True
							tbl = tbl.AsEnumerable.Take(cacheKey.MaxRows.Value).CopyToDataTable
						End If

						'Load results to cache.
						cacheKey.MasterData = tbl
						' The entry is added only after a completed fill, so failures are never
						' cached and are retried on the next call.
						CacheItemList.Add(cacheKey)

						'Cache logging
						cacheKey.Finalise(errMessage, timeStart, Nothing, Nothing, Nothing, False)
					Catch ex As Microsoft.Data.SqlClient.SqlException
						cacheKey.Finalise(errMessage, timeStart, Nothing, Nothing, ex, False)
					Catch ex As Exception
						cacheKey.Finalise(errMessage, timeStart, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then
							Call conn.CloseConn()
						End If
						conn.Dispose()
						adp.Dispose()
					End Try
					' On failure the raw item is returned without running the max-rows handler or
					' ApplyLinq.
					If Not cacheKey.Success Then
						Return cacheKey '**EXIT POINT**
					End If
				End If

				'Handle MaxRows messaging.
				If cacheKey.IsMaxRows Then
					' Fires for cache hits as well as fresh fetches whenever the stored table was
					' truncated.
					GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheKey)
				End If

				'Return data from cache.
				Return cacheKey.ApplyLinq(AssetModelID, AssetTypeID) '**EXIT POINT**

			Finally

				'Finally.
				If GALROREN.Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
					' Runs on every exit, including cache hits and failures, whether or not the
					' hourglass was shown.
					GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()
				End If

			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

End Namespace

' Keeps stored-procedure results for a single SalesOrderID filter in memory and answers repeat
' requests from them until they expire. API.Get builds a CacheItem key, drops expired entries, and
' reuses the stored entry with the latest expiry whose SalesOrderID matches. Otherwise it runs the
' procedure, trims the table to the configured row limit and stores it. CacheItemList is shared by
' every call on one API instance, so entries persist between calls and are what CacheExists
' inspects.
Namespace Silos.SalesOrderLine_Stored_ReportList

	Public Class API

		Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

		Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

			_appDbCredentials = appDbCredentials

		End Sub

		''' <summary>
		''' By default this is backed by a ConcurrentQueue, so TryTake removes the oldest entry and
		''' Add appends at the end. The purge loop in Get relies on this to visit each entry once.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "SalesOrderLine_Stored_ReportList"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Counts matches instead of testing for any, so two entries with the same ID would
				' also give False. IDs are Date.Now.Ticks taken when a fetch starts.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](
		  Optional SalesOrderID As Integer? = Nothing
		) As CacheItem

			'Set up the cache key
			Dim cacheKey As New CacheItem(SalesOrderID)
			cacheKey.ProcName = "usp_GetSalesOrderLine_Stored_ReportList"
			cacheKey.RootName = "SalesOrderLine_Stored_ReportList"
			cacheKey.RootDisplayName = "SalesOrderLine_Stored_ReportList"

			Const errMessage As String = Nothing
			' Stamped on every call, whether it is a cache hit or a miss.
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

					If cachedItem.IsMaxRows Then
						'Get the most recent item from the cache storing max rows.
						If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
							cacheKey = cachedItem
							Exit For
						End If
					Else
						'Otherwise, if this is not a MaxRows request, then return the most recent result.

						If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
							cacheKey = cachedItem
							Exit For
						End If
					End If
				Next

				'Get data for cache item if no existing data in cache.
				If cacheKey.MasterData Is Nothing Then

					'Set default cachekey parameters.
					cacheKey.CacheItemID = Date.Now.Ticks
					' Only a fresh key reaches here, because stored entries get MasterData before
					' they are added. Timeout, expiry minutes and row limit are looked up for this
					' procedure.
					cacheKey.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Stored_ReportList)
					cacheKey.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Stored_ReportList)
					cacheKey.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Stored_ReportList)

					'Retrieve data from database with C/P DALReaderSub.
					Dim conn As New GALROREN.Common.DAL.Framework.Connection
					Dim cmd As Microsoft.Data.SqlClient.SqlCommand
					Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim tbl As New DataTable
					Dim timeStart As Long = Date.Now.Ticks
					' Each read of SQLParameters builds new SqlParameter objects, so this list is
					' separate from the one added to the command below. A SqlParameter cannot sit
					' in two commands' collections.
					cacheKey.Parameters = cacheKey.SQLParameters
					Try

						' The hourglass is shown only when the database is hit, but it is hidden
						' in the outer Finally on every call.
						If GALROREN.Common.Helpers.APSV.ShowDALHourGlass IsNot Nothing Then
							GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()
						End If

						'Connect
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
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
						tbl.BeginLoadData()
						adp.Fill(tbl)
						tbl.EndLoadData()

						'Handle max rows
						Dim rowCount As Integer = tbl.Rows.Count
						' Comparing with a MaxRows of Nothing gives Nothing, which If treats as
						' False, so no limit applies. Example: MaxRows 500 and 620 rows sets
						' IsMaxRows and keeps the first 500.
						If rowCount > cacheKey.MaxRows Then
							cacheKey.IsMaxRows = True
							tbl = tbl.AsEnumerable.Take(cacheKey.MaxRows.Value).CopyToDataTable
						End If

						'Load results to cache.
						cacheKey.MasterData = tbl
						' Only a completed fill reaches this Add, so a failed fetch is never
						' cached and the next call tries the database again.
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
					' A failed item is returned as it is, without the max-rows handler.
					If Not cacheKey.Success Then
						Return cacheKey '**EXIT POINT**
					End If
				End If

				'Handle MaxRows messaging.
				If cacheKey.IsMaxRows Then
					' This also runs for cache hits, so the handler fires each time a truncated
					' result is served.
					GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheKey)
				End If

				'Return data from cache.
				Return cacheKey '**EXIT POINT**

			Finally

				'Finally.
				If GALROREN.Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
					GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()
				End If

			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property SalesOrderID As Integer?

		''' <summary>
		''' Rebuilt on every read from the current SalesOrderID, as one Int input parameter.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
				  Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
			Get
				Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
				result.AddRange(Me.SQLParameters)
				Return result
			End Get
		End Property

		Public Sub New()
			MyBase.New()

		End Sub

		''' <summary>
		''' Sets SalesOrderID, the only value Get compares when matching stored entries.
		''' </summary>
		Public Sub New(
		  SalesOrderID As Integer?
		)
			MyBase.New()

			'Set key fields.
			Me.SalesOrderID = SalesOrderID
		End Sub

	End Class

	Public Module Fields

		Public ASSETTYPENAME As String = "ASSETTYPENAME"

		Public SALESORDERID As String = "SALESORDERID"

		Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"

	End Module

End Namespace

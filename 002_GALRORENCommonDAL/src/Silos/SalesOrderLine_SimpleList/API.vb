' Serves sales-order-line simple-list data through an in-memory cache held by each API instance.
' Get rejects web calls that carry no user ID, looks up the web user's name for logging, and drops
' expired cache entries. It then reuses the newest-expiring cached item whose parameters cover the
' request. On a miss it runs the stored procedure, trims the result to the configured row limit,
' caches it and finalises it. Every successful path returns a filtered copy built by ApplyLinq, so
' callers never receive the cached master table itself.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_SimpleList
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared by every call on this instance. Entries are added only after a successful fill and
	''' removed only by the expiry sweep in Get.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_SimpleList"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one cached entry has this ID; no match, or several, gives False.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional AssetID As Integer? = Nothing, Optional SalesOrderLineID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

		' Starts as a fresh item with the requested IDs. A matching cache entry replaces it;
		' otherwise its MasterData stays Nothing, which triggers the database fetch.
		Dim _cacheItem As CacheItem = New CacheItem(AssetID, SalesOrderLineID)
		_cacheItem.ProcName = "usp_GetSalesOrderLine_SimpleList"
		_cacheItem.RootName = "SalesOrderLine_SimpleList"
		_cacheItem.RootDisplayName = "SalesOrderLine_SimpleList"
		Dim webUserName As String = Nothing

		Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

		Try

			'if web and no WebUID passed, then fail
			If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
				' Returns before touching the cache or the database; this is the only Finalise
				' call here with the last flag set.
				_cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return _cacheItem
			End If

			'get the webUsername (only for logging)
			If WebUID.HasValue Then
				Dim response As DAL.Framework.CacheItem

				response = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If Not response.Success Then
					_cacheItem.Finalise(webUserName, Nothing, response.ExtendedErrorMessage, Nothing, Nothing, False)
					Return _cacheItem
				End If

				' Takes the name from the first returned row; it is used only as an argument to
				' the Finalise calls.
				webUserName = response.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

			'remove expired items from cache
			For i As Integer = 1 To CacheItemList.Count
				' The sweep runs Count passes over the queue-backed collection. Each pass takes
				' the front item and appends it again if it is still unexpired, so every item is
				' visited once and expired ones are simply not put back.
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
			Next

			'default to max. cache item
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
				'if cache item is not for unlimited rows and ids specified, ensure ids and maxrows match
				If item.IsMaxRows Then

					'exact match on ids only
					If GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso
								GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then _
						_cacheItem = item : Exit For

				Else

					'exact match on ids only
					If Not item.AssetID.HasValue OrElse GeneralHelpers.ExactMatch(item.AssetID, AssetID) Then
					' Candidates are tried newest expiry first. A truncated item is reused only
					' when both IDs match exactly. A complete item also serves a request for any
					' ID it was loaded without: an item loaded with no AssetID covers a request
					' for AssetID 5, because ApplyLinq later keeps only the ASSETID 5 rows.
					If Not item.SalesOrderLineID.HasValue OrElse GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
							_cacheItem = item : Exit For

						End If
					End If

				End If
			Next

			'if no cache item found for params - go to database to create one ...
			If _cacheItem.MasterData Is Nothing Then

				' The current tick count becomes the ID that CacheExists looks up.
				_cacheItem.CacheItemID = Date.Now.Ticks
				_cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SimpleList)
				_cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SimpleList)
				_cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_SimpleList)

				Dim conn As New DAL.Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim da As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable

				Dim connectionTicks As Long = Date.Now.Ticks
				' SQLParameters builds a new list on every read. A SqlParameter can belong to only
				' one command's collection, so the command below gets its own objects, separate
				' from the ones stored here.
				_cacheItem.Parameters = _cacheItem.SQLParameters

				Try

					Common.Helpers.APSV.ShowDALHourGlass?.Invoke

					' A failed open becomes an exception carrying ConnectionError, and the general
					' catch below finalises the item with it.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

					cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _cacheItem.QueryTimeout, .CommandText = _cacheItem.ProcName}
					cmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
					da.SelectCommand = cmd

					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					Dim Rows As Integer = dt.Rows.Count
					' MaxRows is nullable; with no value the comparison is not True and nothing is
					' trimmed. For example, 1,200 rows with MaxRows 1,000 sets IsMaxRows and keeps
					' the first 1,000 rows.
					If Rows > _cacheItem.MaxRows _
				Then _cacheItem.IsMaxRows = True : dt = dt.AsEnumerable.Take(_cacheItem.MaxRows.Value).CopyToDataTable
					_cacheItem.MasterData = dt
					' Items are cached only after a successful fill; failures are finalised but
					' never added.
					CacheItemList.Add(_cacheItem)

					_cacheItem.Finalise(webUserName, connectionTicks, Nothing, Nothing, Nothing, False)

				Catch sex As SqlClient.SqlException

					'added webuser caller - but not user ...
					_cacheItem.Finalise(webUserName, connectionTicks, Nothing, Nothing, sex, False)

				Catch ex As Exception

					'added webuser caller - but not user ...
					_cacheItem.Finalise(webUserName, connectionTicks, Nothing, ex, Nothing, False)

				Finally
					' Runs on every outcome, closing and disposing the connection and the adapter.
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				' A failed fetch is returned as is, unfiltered and uncached, carrying the details
				' Finalise recorded.
				If Not _cacheItem.Success Then _
			Return _cacheItem

			End If

			If _cacheItem.IsMaxRows Then
				' The handler receives the cached master item, not the filtered copy returned
				' below.
				APSV.HandleDALIsMaxRows?.Invoke(_cacheItem)
			End If

			Return _cacheItem.ApplyLinq(AssetID, SalesOrderLineID, WebUID)

		Finally
			' Hides the hourglass on every exit, including the early returns, although it is shown
			' only before a database fetch.
			Common.Helpers.APSV.HideDALHourGlass?.Invoke
		End Try

	End Function

End Class
End Namespace

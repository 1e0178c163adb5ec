' Serves the stock-location-movement list, filtered by up to eighteen criteria, from an
' instance-held cache with a stored-procedure fallback. Get purges expired entries, then scans the
' cache. A trimmed entry is reused only when every filter matches. An untrimmed one is also reused
' when each of its filters was unset or matches, provided both dates match exactly. On a miss it
' loads, trims and caches the table, and a successful result, cached or fresh, goes through
' ApplyLinq with the caller's filters.
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Linq
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocationMovement_List
Public Class API

#Region " Public Shared "

#End Region

#Region " Private Shared "
	''' <summary>
	''' Per-instance list; a cache hit hands back the stored object itself.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocationMovement_List"
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one entry has this ID.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region " Private "
	Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Constructor "
	Public Sub New(appDbCredentials As AppDBCredentials)

		_appDbCredentials = appDbCredentials
	End Sub
#End Region

#Region " Get "
	Public Function [Get](ByVal Optional FromHandlingUnitStockLocationName As String = Nothing, Optional ToHandlingUnitStockLocationName As String = Nothing, Optional ItemStockLocationName As String = Nothing, Optional PickListRef As String = Nothing, Optional StocktakeRef As String = Nothing, Optional AddedFromDate As Date? = Nothing, Optional AddedToDate As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional DispatchOrderNo As Integer? = Nothing, Optional FromLocationID As Integer? = Nothing, Optional FromStockLocationStockLocationID As Integer? = Nothing, Optional IsInternal As Boolean = False, Optional ItemStockLocationTypeID As Integer? = Nothing, Optional MovementTypeID As Integer? = Nothing, Optional StockCageOwnerClientID As Integer? = Nothing, Optional ToLocationID As Integer? = Nothing, Optional ToStockLocationStockLocationID As Integer? = Nothing) As CacheItem

		' The request's filters are stored on the new item so that a fresh load can be matched by
		' later calls.
		Dim returnData As New CacheItem(FromHandlingUnitStockLocationName, ToHandlingUnitStockLocationName, ItemStockLocationName, PickListRef, StocktakeRef, AddedFromDate, AddedToDate, AddedByUID, ConsignmentClientID, DispatchOrderNo, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationTypeID, MovementTypeID, StockCageOwnerClientID, ToLocationID, ToStockLocationStockLocationID)

		'-----------------------------------------------------------------------------
		'use this for the command object info
		returnData.ProcName = "usp_GetStockLocationMovement_List"
		returnData.RootName = "StockLocationMovement_List"
		returnData.RootDisplayName = "StockLocationMovement_List"

		'-----------------------------------------------------------------------------

		Dim strError As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			'-----------------------------------------------------------------------------
			'clear any expired cache items
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				' Rotating purge: Count entries are each taken once and re-added only if their
				' expiry lies ahead. The bound is fixed before the first take, so with 4 entries
				' and 2 expired, 2 come back.
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next
			'-----------------------------------------------------------------------------

			'-----------------------------------------------------------------------------
			'check whether a cached item exists
			'it's sorted by expiry date desc, so we  get the longest expiry cache item
			For Each itm As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending

				' A trimmed entry does not hold its query's full result, so it is reused only for
				' an identical request, with all eighteen filters an ExactMatch.
				If itm.IsMaxRows Then
					'cached data has exceeded maxrows
					'cached data only valid if query is not masked by MaxRows returned
					If itm.FromHandlingUnitStockLocationName.ExactMatch(FromHandlingUnitStockLocationName) AndAlso
					itm.ToHandlingUnitStockLocationName.ExactMatch(ToHandlingUnitStockLocationName) AndAlso
					itm.ItemStockLocationName.ExactMatch(ItemStockLocationName) AndAlso
					itm.PickListRef.ExactMatch(PickListRef) AndAlso
					itm.StocktakeRef.ExactMatch(StocktakeRef) AndAlso
					itm.AddedFromDate.ExactMatch(AddedFromDate) AndAlso
					itm.AddedToDate.ExactMatch(AddedToDate) AndAlso
					itm.AddedByUID.ExactMatch(AddedByUID) AndAlso
					itm.ConsignmentClientID.ExactMatch(ConsignmentClientID) AndAlso
					itm.DispatchOrderNo.ExactMatch(DispatchOrderNo) AndAlso
					itm.FromLocationID.ExactMatch(FromLocationID) AndAlso
					itm.FromStockLocationStockLocationID.ExactMatch(FromStockLocationStockLocationID) AndAlso
					itm.IsInternal.ExactMatch(IsInternal) AndAlso
					itm.ItemStockLocationTypeID.ExactMatch(ItemStockLocationTypeID) AndAlso
					itm.MovementTypeID.ExactMatch(MovementTypeID) AndAlso
					itm.StockCageOwnerClientID.ExactMatch(StockCageOwnerClientID) AndAlso
					itm.ToLocationID.ExactMatch(ToLocationID) AndAlso
					itm.ToStockLocationStockLocationID.ExactMatch(ToStockLocationStockLocationID) Then
						returnData = itm
						Exit For
					Else
						'different search parameters - don't try to use a cached full list
					End If
				Else
					'cached data returned on this query has less than max rows (or maxrows<=0/null)
					If itm.FromHandlingUnitStockLocationName Is Nothing OrElse itm.FromHandlingUnitStockLocationName.ExactMatch(FromHandlingUnitStockLocationName) Then
						' An untrimmed entry whose filter was Nothing accepts any requested value
						' for that filter. For example, a cached entry with MovementTypeID Nothing
						' matches a request for MovementTypeID 3, and the request's own value then
						' goes to ApplyLinq.
						If itm.ToHandlingUnitStockLocationName Is Nothing OrElse itm.ToHandlingUnitStockLocationName.ExactMatch(ToHandlingUnitStockLocationName) Then
							If itm.ItemStockLocationName Is Nothing OrElse itm.ItemStockLocationName.ExactMatch(ItemStockLocationName) Then
								If itm.PickListRef Is Nothing OrElse itm.PickListRef.ExactMatch(PickListRef) Then
									If itm.StocktakeRef Is Nothing OrElse itm.StocktakeRef.ExactMatch(StocktakeRef) Then
										' The two dates have no Nothing wildcard: both must
										' ExactMatch, and neither is passed to ApplyLinq.
										If itm.AddedFromDate.ExactMatch(AddedFromDate) AndAlso
										itm.AddedToDate.ExactMatch(AddedToDate) Then
											If itm.AddedByUID Is Nothing OrElse itm.AddedByUID.ExactMatch(AddedByUID) Then
												If itm.ConsignmentClientID Is Nothing OrElse itm.ConsignmentClientID.ExactMatch(ConsignmentClientID) Then
													If itm.DispatchOrderNo Is Nothing OrElse itm.DispatchOrderNo.ExactMatch(DispatchOrderNo) Then
														If itm.FromLocationID Is Nothing OrElse itm.FromLocationID.ExactMatch(FromLocationID) Then
															If itm.FromStockLocationStockLocationID Is Nothing OrElse itm.FromStockLocationStockLocationID.ExactMatch(FromStockLocationStockLocationID) Then
																' A cached False accepts either requested value; a
																' cached True accepts only True.
																If itm.IsInternal = False OrElse itm.IsInternal = IsInternal Then
																	If itm.ItemStockLocationTypeID Is Nothing OrElse itm.ItemStockLocationTypeID.ExactMatch(ItemStockLocationTypeID) Then
																		If itm.MovementTypeID Is Nothing OrElse itm.MovementTypeID.ExactMatch(MovementTypeID) Then
																			If itm.StockCageOwnerClientID Is Nothing OrElse itm.StockCageOwnerClientID.ExactMatch(StockCageOwnerClientID) Then
																				If itm.ToLocationID Is Nothing OrElse itm.ToLocationID.ExactMatch(ToLocationID) Then
																					If itm.ToStockLocationStockLocationID Is Nothing OrElse itm.ToStockLocationStockLocationID.ExactMatch(ToStockLocationStockLocationID) Then
																						' The first match in the descending scan is the
																						' entry that expires last.
																						returnData = itm
																						Exit For
																					End If
																				End If
																			End If
																		End If
																	End If
																End If
															End If
														End If
													End If
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			Next
			'-----------------------------------------------------------------------------

			'-----------------------------------------------------------------------------
			'if no cache object has been found, query the database
			If returnData.MasterData Is Nothing Then

				'-----------------------------------------------------------------------------
				'these parameters set when cache is set
				returnData.CacheItemID = Date.Now.Ticks
				' Settings are read per procedure before the query and kept on the cached item.
				returnData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_List)
				returnData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_List)
				returnData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_List)
				'-----------------------------------------------------------------------------

				Dim conn As New Connection
				Dim sqlComm As SqlCommand
				Dim sqlDA As New SqlDataAdapter
				Dim dt As New DataTable
				Dim dateTimeStart As Long = Date.Now.Ticks

				' Separate from the list added to the command, because each read of SQLParameters
				' builds new SqlParameter objects. A parameter can sit in only one command's
				' collection.
				returnData.Parameters = returnData.SQLParameters

				Try

					If APSV.ShowDALHourGlass IsNot Nothing Then
						APSV.ShowDALHourGlass.Invoke()
					End If

					' A failed open becomes an exception, so the general Catch reports it through
					' Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					sqlComm = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = returnData.QueryTimeout,
						.CommandText = returnData.ProcName}

					sqlComm.Parameters.AddRange(returnData.SQLParameters.ToArray)
					sqlDA.SelectCommand = sqlComm
					dt.BeginLoadData()
					sqlDA.Fill(dt)
					dt.EndLoadData()

					'dropping excess rows
					If returnData.MaxRows > 0 AndAlso dt.Rows.Count > returnData.MaxRows Then
						returnData.IsMaxRows = True
						dt = dt.AsEnumerable().Take(returnData.MaxRows).CopyToDataTable()
					End If

					returnData.MasterData = dt

					' Only reached after a successful fill, so failed queries are never cached.
					CacheItemList.Add(returnData)

					returnData.Finalise(strError, dateTimeStart)

				Catch sex As SqlException

					' Must stay ahead of the general Catch, since SqlException derives from
					' Exception.
					returnData.Finalise(strError, dateTimeStart, , , sex)

				Catch ex As Exception

					'log error
					returnData.Finalise(strError, dateTimeStart, , ex)

				Finally

					' Runs on every outcome, closing and disposing the connection and the adapter.
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
					sqlDA.Dispose()

				End Try

				' Returns the failed item as is, skipping both the max-rows hook and ApplyLinq.
				If returnData.Success = False Then
					'error connecting to sql
					Return returnData
				End If

			End If
			'-----------------------------------------------------------------------------

			If returnData.IsMaxRows Then
				' Fires for a trimmed entry whether it came from the cache or from this load.
				If APSV.HandleDALIsMaxRows IsNot Nothing Then
					APSV.HandleDALIsMaxRows.Invoke(returnData)
				End If
			End If

			' Receives the caller's filters, not the cached entry's, so a reused entry and a fresh
			' load pass through the same step. The two dates are not among these filters.
			Return returnData.ApplyLinq(FromHandlingUnitStockLocationName, ToHandlingUnitStockLocationName, ItemStockLocationName, PickListRef, StocktakeRef, AddedByUID, ConsignmentClientID, DispatchOrderNo, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationTypeID, MovementTypeID, StockCageOwnerClientID, ToLocationID, ToStockLocationStockLocationID)

		Finally

			' Runs on every path, including cache hits where the hourglass was never shown.
			If APSV.HideDALHourGlass IsNot Nothing Then
				APSV.HideDALHourGlass.Invoke()
			End If

		End Try

	End Function

#End Region

End Class
End Namespace

' Serves the stock-location-movement item list for one ItemStockLocationID from an in-memory
' cache, with a stored-procedure call as the fallback. Get first purges expired entries from
' CacheItemList. It then looks for a live entry with a matching ID. Only when none supplies
' MasterData does it open a connection, fill a DataTable, trim it to MaxRows and add it to the
' cache. The APSV hourglass and max-rows hooks run around this path, and Finalise records the
' outcome on the returned CacheItem.
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Linq
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocationMovement_ItemStockLocationList
Public Class API

#Region " Public Shared "

#End Region

#Region " Private Shared "
	''' <summary>
	''' Each API instance holds its own list, and a cache hit returns the stored object itself.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocationMovement_ItemStockLocationList"
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one entry carries this ID; zero or several matches both give
			' False.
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
	Public Function [Get](ByVal Optional ItemStockLocationID As Integer? = Nothing) As CacheItem

		Dim returnData As New CacheItem(ItemStockLocationID)

		'-----------------------------------------------------------------------------
		'use this for the command object info
		returnData.ProcName = "usp_GetStockLocationMovement_ItemStockLocationList"
		returnData.RootName = "StockLocationMovement_ItemStockLocationList"
		returnData.RootDisplayName = "StockLocationMovement_ItemStockLocationList"

		'-----------------------------------------------------------------------------

		Dim strError As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			'-----------------------------------------------------------------------------
			'clear any expired cache items
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				' Rotates the collection once, because the loop bound is read before the first
				' take. Each pass takes one entry and re-adds it only if its expiry is still
				' ahead, so 3 entries with 1 expired leave 2.
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next
			'-----------------------------------------------------------------------------

			'-----------------------------------------------------------------------------
			'check whether a cached item exists
			'it's sorted by expiry date desc, so we  get the longest expiry cache item
			For Each itm As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending

				' Both branches accept the same ExactMatch on the ID. Because of the descending
				' sort, the first hit is the entry that expires last.
				If itm.IsMaxRows Then
					'cached data has exceeded maxrows
					'cached data only valid if query is not masked by MaxRows returned
					If itm.ItemStockLocationID.ExactMatch(ItemStockLocationID) Then
						returnData = itm
						Exit For
					Else
						'different search parameters - don't try to use a cached full list
					End If
				Else
					'cached data returned on this query has less than max rows (or maxrows<=0/null)
					If itm.ItemStockLocationID.ExactMatch(ItemStockLocationID) = True Then
						returnData = itm
						Exit For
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
				' Timeout, expiry minutes and row cap are read per procedure and kept on the item
				' that gets cached.
				returnData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ItemStockLocationList)
				returnData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ItemStockLocationList)
				returnData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ItemStockLocationList)
				'-----------------------------------------------------------------------------

				Dim conn As New Connection
				Dim sqlComm As SqlCommand
				Dim sqlDA As New SqlDataAdapter
				Dim dt As New DataTable
				Dim dateTimeStart As Long = Date.Now.Ticks

				' Each read of SQLParameters builds new SqlParameter objects, so this list and the
				' one added to the command are separate. A parameter can sit in only one command's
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
					If dt.Rows.Count > returnData.MaxRows Then
						returnData.IsMaxRows = True
						' Keeps the first MaxRows rows: with a cap of 500 and 620 rows returned,
						' 500 are cached and IsMaxRows is set.
						dt = dt.AsEnumerable().Take(returnData.MaxRows).CopyToDataTable()
					End If

					returnData.MasterData = dt

					' Only reached after a successful fill, so failed queries never enter the
					' cache.
					CacheItemList.Add(returnData)

					returnData.Finalise(strError, dateTimeStart)

				Catch sex As SqlException

					' Must precede the general Catch, since SqlException derives from Exception.
					returnData.Finalise(strError, dateTimeStart, , , sex)

				Catch ex As Exception

					'log error
					returnData.Finalise(strError, dateTimeStart, , ex)

				Finally

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
					sqlDA.Dispose()

				End Try

				' A failed load returns here without raising the max-rows hook.
				If returnData.Success = False Then
					'error connecting to sql
					Return returnData
				End If

			End If
			'-----------------------------------------------------------------------------

			If returnData.IsMaxRows Then
				If APSV.HandleDALIsMaxRows IsNot Nothing Then
					APSV.HandleDALIsMaxRows.Invoke(returnData)
				End If
			End If

			Return returnData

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

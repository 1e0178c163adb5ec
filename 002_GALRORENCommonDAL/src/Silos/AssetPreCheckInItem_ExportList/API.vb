Option Explicit On

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.AssetPreCheckInItem_ExportList

	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "AssetPreCheckInItem_ExportList"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one item has this id. Ids come from Date.Now.Ticks, so
				' two items made in the same tick make this False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Returns a CacheItem in every case. Query and connection errors are recorded on it
		''' through Finalise, and Success is False, instead of being thrown to the caller.
		''' </summary>
		Public Function [Get](Optional AddedFromDate As Date? = Nothing, Optional AddedToDate As Date? = Nothing, Optional CheckedInFromDate As Date? = Nothing, Optional CheckedInToDate As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional CheckedInByUID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ReturnReasonID As Integer? = Nothing, Optional TrackingCode As String = Nothing, Optional FilterAssetPreCheckInStatusID As Integer? = Nothing) As CacheItem

			Dim thisCacheItem As New CacheItem(AddedFromDate, AddedToDate, CheckedInFromDate, CheckedInToDate, AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, CheckedInByUID, ConsignmentClientID, ReturnReasonID, TrackingCode, FilterAssetPreCheckInStatusID)
			thisCacheItem.ProcName = "usp_GetAssetPreCheckInItem_ExportList"
			thisCacheItem.RootName = "AssetPreCheckInItem_ExportList"
			thisCacheItem.RootDisplayName = "AssetPreCheckInItem_ExportList"
			Dim ProcName As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				'remove any expired cache items
				For i As Integer = 1 To CacheItemList.Count
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
				Next

				'sort cache items so most recent ones are 1st
				For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
					'if the criteria search is meant to return max rows then there is not point trying to dig thru existing 
					'cache because we only want to see if there is an exact match
					If item.IsMaxRows Then
						'we are searching for a large dataset
						'basically dont bother looking thru cache
						'just see if we already have the exact match in cache
						If Not item.AddedFromDate.ExactMatch(AddedFromDate) _
OrElse Not item.AddedToDate.ExactMatch(AddedToDate) _
OrElse Not item.CheckedInFromDate.ExactMatch(CheckedInFromDate) _
OrElse Not item.CheckedInToDate.ExactMatch(CheckedInToDate) _
OrElse Not item.AddedByUID.ExactMatch(AddedByUID) _
OrElse Not item.AssetModelID.ExactMatch(AssetModelID) _
OrElse Not item.AssetSerialNo.ExactMatch(AssetSerialNo) _
OrElse Not item.AssetTypeID.ExactMatch(AssetTypeID) _
OrElse Not item.CheckedInByUID.ExactMatch(CheckedInByUID) _
OrElse Not item.ConsignmentClientID.ExactMatch(ConsignmentClientID) _
OrElse Not item.ReturnReasonID.ExactMatch(ReturnReasonID) _
OrElse Not item.TrackingCode.ExactMatch(TrackingCode) _
OrElse Not item.FilterAssetPreCheckInStatusID.ExactMatch(FilterAssetPreCheckInStatusID) _
Then
							'doesnt match
							Continue For
						Else
							' A truncated item is missing rows, so narrowing it could drop rows
							' that should match. It is reused only for an identical search.
							thisCacheItem = item
							Exit For
						End If

					Else
						'we are searching for any record the criteria might return
						'so we can just dig thru the existing cache
						'and apply different criteria
						If item.AddedFromDate.ExactMatch(AddedFromDate) _
AndAlso item.AddedToDate.ExactMatch(AddedToDate) _
AndAlso item.CheckedInFromDate.ExactMatch(CheckedInFromDate) _
AndAlso item.CheckedInToDate.ExactMatch(CheckedInToDate) _
AndAlso (item.AddedByUID Is Nothing OrElse item.AddedByUID.ExactMatch(AddedByUID)) _
AndAlso (item.AssetModelID Is Nothing OrElse item.AssetModelID.ExactMatch(AssetModelID)) _
AndAlso (item.AssetSerialNo Is Nothing OrElse item.AssetSerialNo.ExactMatch(AssetSerialNo)) _
AndAlso (item.AssetTypeID Is Nothing OrElse item.AssetTypeID.ExactMatch(AssetTypeID)) _
AndAlso (item.CheckedInByUID Is Nothing OrElse item.CheckedInByUID.ExactMatch(CheckedInByUID)) _
AndAlso (item.ConsignmentClientID Is Nothing OrElse item.ConsignmentClientID.ExactMatch(ConsignmentClientID)) _
AndAlso (item.ReturnReasonID Is Nothing OrElse item.ReturnReasonID.ExactMatch(ReturnReasonID)) _
AndAlso (item.TrackingCode Is Nothing OrElse item.TrackingCode.ExactMatch(TrackingCode)) _
AndAlso item.FilterAssetPreCheckInStatusID.ExactMatch(FilterAssetPreCheckInStatusID) _
Then
							' A cached item that did not hit the row limit holds every row for its
							' criteria. So it can serve any search whose filters are equal or
							' narrower, because ApplyLinq narrows it later. Dates and status must
							' match exactly, since ApplyLinq does not filter on them again.
							thisCacheItem = item
							Exit For
						End If
					End If

				Next

				' MasterData is only Nothing when no cached item matched, so only then is the
				' database queried. The item is added to the cache only after a successful fill,
				' so failed searches are never cached.
				If thisCacheItem.MasterData Is Nothing Then

					thisCacheItem.CacheItemID = Date.Now.Ticks
					thisCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_ExportList)
					thisCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_ExportList)
					thisCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_ExportList)
					Dim thisConn As New Framework.Connection
					Dim thisCmd As SqlCommand
					Dim thisDA As New SqlDataAdapter
					Dim thisDT As New DataTable
					Dim queryTicks As Long = Date.Now.Ticks

					thisCacheItem.Parameters = thisCacheItem.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke

						' OpenConn reports failure by returning False. The throw sends that
						' failure to the catch below so it reaches Finalise.
						If Not thisConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(thisConn.ConnectionError)
						End If

						thisCmd = New SqlCommand With
						{
							.Connection = thisConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = thisCacheItem.QueryTimeout,
							.CommandText = thisCacheItem.ProcName
						}

						thisCmd.Parameters.AddRange(thisCacheItem.SQLParameters.ToArray)
						thisDA.SelectCommand = thisCmd

						thisDT.BeginLoadData()
						thisDA.Fill(thisDT)
						thisDT.EndLoadData()

						'check if the no of records have hit the cache item max rows limit
						If thisDT.Rows.Count > thisCacheItem.MaxRows Then
							' Example: with MaxRows 1000 and 1001 rows returned, the item is
							' flagged and keeps the first 1000. Exactly 1000 rows is not flagged.
							thisCacheItem.IsMaxRows = True
							' If MaxRows is zero or less, Take yields no rows and CopyToDataTable
							' throws. The general catch then records this as a failure.
							thisDT = thisDT.AsEnumerable.Take(thisCacheItem.MaxRows).CopyToDataTable
						End If

						'add data to cache object
						thisCacheItem.MasterData = thisDT

						'add the cache item to the cache
						CacheItemList.Add(thisCacheItem)

						'update the cache item status
						thisCacheItem.Finalise(ProcName, queryTicks, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						'update the cache item status
						thisCacheItem.Finalise(ProcName, queryTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						'update the cache item status
						thisCacheItem.Finalise(ProcName, queryTicks, Nothing, ex, Nothing, False)
					Finally
						thisConn?.CloseConn
						thisConn.Dispose()
						thisDA.Dispose()
					End Try

					'if something went wrong
					If Not thisCacheItem.Success Then Return thisCacheItem

				End If

				'if there are too many results then notify client (if handler provided)
				If thisCacheItem.IsMaxRows Then
					' Raised for fresh results and for cache hits alike, so the user is warned
					' every time truncated data is served.
					APSV.HandleDALIsMaxRows?.Invoke(thisCacheItem)
				End If

				'filter by any other criteria and return search results that loosely(subset) match criteria
				Return thisCacheItem.ApplyLinq(AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, CheckedInByUID, ConsignmentClientID, ReturnReasonID, TrackingCode)

			Finally
				' Runs on every exit, including the early failure return and cache hits where the
				' hourglass was never shown.
				APSV.HideDALHourGlass?.Invoke
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class


End Namespace

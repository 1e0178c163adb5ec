' Serves a filtered list of asset-decision review rows from a stored procedure, keeping earlier
' result tables in an in-memory cache and reusing them when their filters cover a new request. Get
' builds a CacheItem from its arguments, drops expired entries, searches the rest newest expiry
' first, and queries the database only when no entry supplies MasterData. A fresh result is
' trimmed to MaxRows, added to CacheItemList, then narrowed with ApplyLinq using the caller's
' filters. The outer Finally invokes the hide-hourglass callback however Get exits.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_RepatAssetDecisionReviewList

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_RepatAssetDecisionReviewList"

		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry has the id, so zero or duplicate ids both give
				' False; ids are the load time's Date.Now.Ticks.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)

			_appDbCredentials = appDbCredentials

		End Sub

		Public Function [Get](
			Optional ByVal AssetModelID As Integer? = Nothing,
			Optional ByVal AssetSerialNo As String = Nothing,
			Optional ByVal AssetStatusID As Integer? = Nothing,
			Optional ByVal AssetTypeID As Integer? = Nothing,
			Optional ByVal CompositeRepatAssetDecisionByUID As Integer? = Nothing,
			Optional ByVal CompositeRepatAssetDecisionDate As Date? = Nothing,
			Optional ByVal CompositeRepatAssetDecisionID As Integer? = Nothing,
			Optional ByVal IsCompositeLastRepatAssetDecision As Boolean = False,
			Optional ByVal LocationID As Integer? = Nothing,
			Optional ByVal OwnerClientID As Integer? = Nothing
			) As CacheItem

			' Starts with no MasterData; it is replaced below if a cached entry matches, and the
			' check before the query relies on that.
			Dim HandledItem As New CacheItem(AssetModelID, AssetSerialNo, AssetStatusID, AssetTypeID, CompositeRepatAssetDecisionByUID, CompositeRepatAssetDecisionDate, CompositeRepatAssetDecisionID, IsCompositeLastRepatAssetDecision, LocationID, OwnerClientID)

			HandledItem.ProcName = "usp_GetSalesOrderLine_RepatAssetDecisionReviewList"
			HandledItem.RootName = "SalesOrderLine_RepatAssetDecisionReviewList"
			HandledItem.RootDisplayName = "SalesOrderLine_RepatAssetDecisionReviewList"

			Dim ErrorMessage As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try

				'clear any expired items from the cache
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					' BlockingCollection is queue-ordered by default, so taking Count items and
					' re-adding only those with a future expiry visits each original entry once
					' and drops expired ones.
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				'look for a cached version that satisfies the requested query
				For Each item As CacheItem In (From ci As CacheItem In CacheItemList Order By ci.ExpiryDateTime Descending)

					' A capped entry holds only its first MaxRows rows, so filtering it locally
					' could miss rows; it is reused only when every filter matches exactly.
					If item.IsMaxRows Then

						'if the cached item is maxRows and the query parameters are not the same then ignore the cached item, otherwise use it
						If Not ExactMatch(item.AssetModelID, AssetModelID) OrElse Not ExactMatch(item.AssetSerialNo, AssetSerialNo) OrElse Not ExactMatch(item.AssetStatusID, AssetStatusID) OrElse Not ExactMatch(item.AssetTypeID, AssetTypeID) OrElse Not ExactMatch(item.CompositeRepatAssetDecisionByUID, CompositeRepatAssetDecisionByUID) OrElse Not ExactMatch(item.CompositeRepatAssetDecisionDate, CompositeRepatAssetDecisionDate) OrElse Not ExactMatch(item.CompositeRepatAssetDecisionID, CompositeRepatAssetDecisionID) OrElse Not ExactMatch(item.IsCompositeLastRepatAssetDecision, New Boolean?(IsCompositeLastRepatAssetDecision)) OrElse Not ExactMatch(item.LocationID, LocationID) OrElse Not ExactMatch(item.OwnerClientID, OwnerClientID) Then
							'do nothing
						Else
							HandledItem = item
							Exit For
						End If

					Else

						' An uncapped entry holds every row for its own filters, so a filter it
						' left empty covers any requested value, which ApplyLinq narrows later; an
						' entry loaded with only LocationID 5 can serve a request for LocationID 5
						' and OwnerClientID 7.
						If Not item.AssetModelID.HasValue OrElse ExactMatch(item.AssetModelID, AssetModelID) Then
							If item.AssetSerialNo IsNot Nothing AndAlso Not ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
								'do nothing
							Else
								If Not item.AssetStatusID.HasValue OrElse ExactMatch(item.AssetStatusID, AssetStatusID) Then
									If Not item.AssetTypeID.HasValue OrElse ExactMatch(item.AssetTypeID, AssetTypeID) Then
										If Not item.CompositeRepatAssetDecisionByUID.HasValue OrElse ExactMatch(item.CompositeRepatAssetDecisionByUID, CompositeRepatAssetDecisionByUID) Then
											' The date has no wildcard, since ApplyLinq is never
											' given it and cannot narrow by it afterwards.
											If ExactMatch(item.CompositeRepatAssetDecisionDate, CompositeRepatAssetDecisionDate) Then
												If Not item.CompositeRepatAssetDecisionID.HasValue OrElse ExactMatch(item.CompositeRepatAssetDecisionID, CompositeRepatAssetDecisionID) Then
													' An entry loaded with False covers both values; one
													' loaded with True serves only True requests.
													If Not item.IsCompositeLastRepatAssetDecision OrElse item.IsCompositeLastRepatAssetDecision = IsCompositeLastRepatAssetDecision Then
														If Not item.LocationID.HasValue OrElse ExactMatch(item.LocationID, LocationID) Then
															If Not item.OwnerClientID.HasValue OrElse ExactMatch(item.OwnerClientID, OwnerClientID) Then
																HandledItem = item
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
				Next

				If HandledItem.MasterData Is Nothing Then
					HandledItem.CacheItemID = Date.Now.Ticks
					' Timeout, expiry minutes and row cap are looked up per procedure from the
					' data layer.
					HandledItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDecisionReviewList)
					HandledItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDecisionReviewList)
					HandledItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDecisionReviewList)

					Dim c As New Connection
					Dim ddc As New SqlDataAdapter
					Dim dt As New DataTable
					Dim bid As Long = Date.Now.Ticks
					Dim cmd As SqlCommand

					HandledItem.Parameters = HandledItem.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						' A failed open becomes an exception here so the general Catch records it
						' through Finalise.
						If c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							Throw New Exception(c.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = c.Conn,
							.CommandType = System.Data.CommandType.StoredProcedure,
							.CommandTimeout = HandledItem.QueryTimeout,
							.CommandText = HandledItem.ProcName
						}

						cmd.Parameters.AddRange(HandledItem.SQLParameters.ToArray)

						ddc.SelectCommand = cmd
						dt.BeginLoadData()
						ddc.Fill(dt)
						dt.EndLoadData()

						' With MaxRows 500 and 501 rows returned, the item is flagged and keeps
						' the first 500; if MaxRows has no value the comparison is Nothing and no
						' trimming happens.
						If dt.Rows.Count > HandledItem.MaxRows Then
							HandledItem.IsMaxRows = True
							dt = dt.AsEnumerable().Take(HandledItem.MaxRows.Value).CopyToDataTable()
						End If

						HandledItem.MasterData = dt
						' The entry joins the cache before Finalise reports the outcome.
						CacheItemList.Add(HandledItem)

						HandledItem.Finalise(ErrorMessage, bid, Nothing, Nothing, Nothing, False)

					Catch SqlEx As Microsoft.Data.SqlClient.SqlException

						HandledItem.Finalise(ErrorMessage, bid, Nothing, Nothing, SqlEx, False)

					Catch ex As Exception

						HandledItem.Finalise(ErrorMessage, bid, Nothing, ex, Nothing, False)

					Finally
						If Not c Is Nothing Then c.CloseConn()
						c.Dispose()
						ddc.Dispose()

					End Try

					' A failed load returns as is, skipping the max-rows callback and ApplyLinq.
					If HandledItem.Success = False Then Return HandledItem

				End If

				' Fires for both cached and freshly loaded capped items so the caller learns the
				' rows were cut.
				If HandledItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(HandledItem)

				' Every filter except the date is passed on, letting a broader cached table be
				' narrowed to this request.
				Return HandledItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetStatusID, AssetTypeID, CompositeRepatAssetDecisionByUID, CompositeRepatAssetDecisionID, IsCompositeLastRepatAssetDecision, LocationID, OwnerClientID)

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

End Namespace

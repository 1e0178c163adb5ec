' Runs usp_GetSalesOrderLine_ServiceContractTransferList behind an in-memory cache that each API
' instance keeps in a BlockingCollection. Each Get call first drops expired entries and then looks
' for a cached entry that covers the requested filters. A truncated max-rows entry must match
' every filter exactly, while a complete entry may have been fetched with some filters left empty
' and so be broader. On a miss it queries the database with the credentials given to the
' constructor, caps the row count and stores the new entry. In either case the result is narrowed
' with ApplyLinq before it is returned.
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_ServiceContractTransferList

	Public Class API

		''' <summary>
		''' Server, database, user and password used to open every connection this instance makes.
		''' </summary>
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		#Region "Properties"
		''' <summary>
		''' Shared by every Get call on this instance; entries are taken out and re-added during
		''' expiry, so the order of the collection is not stable.
		''' </summary>
		Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_ServiceContractTransferList"
		#End Region

		#Region "Public Methods"
		Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
			Get
				' True only when exactly one entry has the id; zero matches or duplicate ids give
				' False. Ids come from DateTime.Now.Ticks, so entries created in the same tick
				' would share one.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Omitted arguments stay Nothing, except IsNotPendingTransfer, which is a Boolean and so
		''' becomes False. The new CacheItem built from them is kept only if no cached entry
		''' matches.
		''' </summary>
		Public Function [Get](Optional ByVal AssetModelID As Integer? = Nothing, Optional ByVal AssetSerialNo As String = Nothing, Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal ConsignmentClientID As Integer? = Nothing, Optional ByVal CurrentSalesOrderID As Integer? = Nothing, Optional ByVal CurrentServiceContractID As Integer? = Nothing, Optional ByVal FilterAssetStatusID As Integer? = Nothing, Optional ByVal IsNotPendingTransfer As Boolean = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal ManufacturerID As Integer? = Nothing, Optional ByVal SalesOrderID As Integer? = Nothing, Optional ByVal StockCageStockLocationName As String = Nothing, Optional ByVal CriticalFailureCategoryID As Integer? = Nothing) As CacheItem
			Dim result As CacheItem
			Dim item As CacheItem = New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID, CurrentSalesOrderID, CurrentServiceContractID, FilterAssetStatusID, IsNotPendingTransfer, LocationID, ManufacturerID, SalesOrderID, StockCageStockLocationName, CriticalFailureCategoryID)
			Dim errMessage As String = Nothing

			item.ProcName = "usp_GetSalesOrderLine_ServiceContractTransferList"
			item.RootName = "SalesOrderLine_ServiceContractTransferList"
			item.RootDisplayName = "SalesOrderLine_ServiceContractTransferList"

			#If AppContext = "SAW" Then
				GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
			#End If

			Try

				'cache expiry and deletes for principal cache
				For i As Integer = 1 To Me.CacheItemList.Count
					Dim dependentCache As CacheItem = Nothing
					' The loop bound is read once, so each entry present at the start is taken
					' once and re-added only if its expiry is still in the future. For example,
					' with three entries of which one has expired, two remain afterwards.
					If Me.CacheItemList.TryTake(dependentCache) AndAlso dependentCache.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(dependentCache)
				Next

				'is the search already cached?
				For Each cachedItem As CacheItem In From cachedItems As CacheItem In Me.CacheItemList Order By cachedItems.ExpiryDateTime Descending
					' Entries are tried latest expiry first, and the first match replaces item.
					' Its MasterData is then set, so the database query below is skipped.
					If cachedItem.IsMaxRows Then
						'is it a max rows cache and are there any larger cached item to base it on?
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CurrentSalesOrderID, CurrentSalesOrderID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CurrentServiceContractID, CurrentServiceContractID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterAssetStatusID, FilterAssetStatusID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.IsNotPendingTransfer, IsNotPendingTransfer) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.StockCageStockLocationName, StockCageStockLocationName) Then Continue For
						If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
						item = cachedItem
						Exit For
					Else
						'is it within the cache parameters?
						If cachedItem.AssetModelID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
							' A complete entry may be broader than the request. Where the cached
							' value is Nothing, that filter was not applied when fetching, so any
							' requested value is covered; the other filters must match exactly.
							If cachedItem.AssetSerialNo Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then
								If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
									If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
										If cachedItem.CurrentSalesOrderID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CurrentSalesOrderID, CurrentSalesOrderID) Then
											If cachedItem.CurrentServiceContractID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CurrentServiceContractID, CurrentServiceContractID) Then
												If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterAssetStatusID, FilterAssetStatusID) Then
													' A cached False means the pending-transfer filter
													' was off, so the entry serves either request; a
													' cached True serves only a True request.
													If cachedItem.IsNotPendingTransfer = False OrElse cachedItem.IsNotPendingTransfer = IsNotPendingTransfer Then
														If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
															If cachedItem.ManufacturerID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
																If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
																	' This filter has no broadening rule and is compared
																	' with plain VB string equality.
																	If cachedItem.StockCageStockLocationName = StockCageStockLocationName Then
																		If cachedItem.CriticalFailureCategoryID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CriticalFailureCategoryID, CriticalFailureCategoryID) Then
																			' The filters that may be broader here are the same
																			' ones later passed to ApplyLinq.
																			item = cachedItem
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
				Next
				'end cache search

				If item.MasterData Is Nothing Then

					'has not been cached

					item.CacheItemID = DateTime.Now.Ticks
					' Timeout, expiry minutes and row cap are looked up per procedure through the
					' shared data-layer settings rather than fixed here.
					item.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractTransferList)
					item.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractTransferList)
					item.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ServiceContractTransferList)
					Dim connection As DAL.Framework.Connection = New DAL.Framework.Connection
					Dim command As SqlClient.SqlCommand
					Dim adapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
					Dim dTable As DataTable = New DataTable
					Dim startTime As Long = DateTime.Now.Ticks

					' Records the parameters used for this entry; the command below gets its own
					' freshly built list.
					item.Parameters = item.SQLParameters

					Try
						GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
						If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							command = New SqlClient.SqlCommand
							command.Connection = connection.Conn
							command.CommandType = CommandType.StoredProcedure
							command.CommandTimeout = item.QueryTimeout
							command.CommandText = item.ProcName
							command.Parameters.AddRange(item.SQLParameters.ToArray)
							adapter.SelectCommand = command
							dTable.BeginLoadData()
							adapter.Fill(dTable)
							dTable.EndLoadData()
							' Example: with MaxRows 500 and 650 rows returned, only the first 500
							' are kept and IsMaxRows is set. Rows past the cap are lost, which is
							' why such an entry later needs an exact filter match.
							If dTable.Rows.Count > item.MaxRows Then
								'max rows returned - store as such and need to ensure base data is returned on the next uncached db search
								item.IsMaxRows = True
								dTable = dTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
							End If
							item.MasterData = dTable
							' Reached only after Fill succeeds, so a failed query is never cached.
							Me.CacheItemList.Add(item)
							item.Finalise(errMessage, startTime, Nothing, Nothing, Nothing, False)
						Else
							' A failed open becomes a general Exception, which is reported as
							' Finalise's fourth argument; SQL errors go in the fifth.
							Throw New Exception(connection.ConnectionError)
						End If
					Catch ex As SqlClient.SqlException
						item.Finalise(errMessage, startTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						item.Finalise(errMessage, startTime, Nothing, ex, Nothing, False)
					Finally
						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						adapter.Dispose()
					End Try

					' On failure the entry is returned without ApplyLinq, and the outer Finally
					' still runs.
					If item.Success = False Then Return item

				End If

				If item.IsMaxRows Then
					' Invoked for any capped result, cached or fresh, and only if a handler has
					' been assigned.
					GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)
				End If

				' Both cached and fresh entries pass through here with the seven filters for which
				' a broader cached entry was accepted.
				result = item.ApplyLinq(AssetModelID, AssetSerialNo, CurrentSalesOrderID, CurrentServiceContractID, IsNotPendingTransfer, ManufacturerID, CriticalFailureCategoryID)

			Finally

				#If AppContext = "SAW" Then
					' In SAW builds this runs on every exit path, including the early return on
					' failure.
					GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
				#End If

			End Try
			Return result
		End Function
		#End Region

	End Class

	Public Class CacheExpiry

	End Class

End Namespace

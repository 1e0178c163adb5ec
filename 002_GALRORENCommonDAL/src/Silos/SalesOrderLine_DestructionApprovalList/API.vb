' Serves the destruction approval list for sales order lines, reusing query results cached in
' memory when a stored entry covers the requested filters. Get first drops expired entries, then
' searches the shared CacheItemList for a usable one. On a miss it runs the stored procedure, caps
' the rows at the configured maximum, caches the table and finalises the item. Either way the data
' returned comes from ApplyLinq, which narrows a broader cached table to the caller's filters,
' while CacheExists reports on the same list by CacheItemID.
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers

Namespace Silos.SalesOrderLine_DestructionApprovalList
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	''' <summary>
	''' Shared by every Get call on this instance; entries are added only after their table is
	''' filled, so each one holds MasterData.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_DestructionApprovalList"
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one entry carries the id, so zero or duplicate matches both
			' give False.
			Dim result As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
			Return (result = 1)
		End Get
	End Property

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetStatusID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional ManufacturerID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional FilterAssetMatchTypeID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional DestructionApprovedDate As Date? = Nothing, Optional HandlingUnitStockLocationName As String = Nothing, Optional OriginatorClientID As Integer? = Nothing, Optional CriticalFailureCategoryID As Integer? = Nothing, Optional CompositeOwnerClientID As Integer? = Nothing) As CacheItem

		Dim thisItem As New CacheItem(AssetModelID, AssetSerialNo, AssetStatusID, AssetTypeID, ConsignmentClientID, SalesOrderID, ManufacturerID, LocationID, FilterAssetMatchTypeID, StockCageStockLocationName, ServiceContractID, DestructionApprovedDate, HandlingUnitStockLocationName, OriginatorClientID, CriticalFailureCategoryID, CompositeOwnerClientID)
		thisItem.ProcName = "usp_GetSalesOrderLine_DestructionApprovalList"
		thisItem.RootName = "SalesOrderLine_DestructionApprovalList"
		thisItem.RootDisplayName = "SalesOrderLine_DestructionApprovalList"

		Dim ErrMessage As String = Nothing

		' Stamped on every call, whether the result comes from the cache or the database.
		APSV.LastActivityDateTime = Date.Now

		Try
			'delete expired cache entries
			For i As Integer = 1 To CacheItemList.Count
				' The loop bound is fixed at the starting count, so each entry is taken once and
				' only unexpired ones are re-added; e.g. 5 entries with 2 expired leave 3.
				Dim item2 As CacheItem = Nothing
				If CacheItemList.TryTake(item2) AndAlso item2.ExpiryDateTime > Date.Now Then CacheItemList.Add(item2)
			Next

			' find an existing cache item
			For Each itemX In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' Entries are tried newest expiry first. A truncated entry lacks the rows beyond
				' MaxRows, so it is reused only when all sixteen filters match, since narrowing it
				' could miss rows.
				If itemX.IsMaxRows Then
					'is it an exact match
					If Not ExactMatch(itemX.AssetModelID, AssetModelID) Then Continue For
					If Not ExactMatch(itemX.AssetSerialNo, AssetSerialNo) Then Continue For
					If Not ExactMatch(itemX.AssetStatusID, AssetStatusID) Then Continue For
					If Not ExactMatch(itemX.AssetTypeID, AssetTypeID) Then Continue For
					If Not ExactMatch(itemX.ConsignmentClientID, ConsignmentClientID) Then Continue For
					If Not ExactMatch(itemX.SalesOrderID, SalesOrderID) Then Continue For
					If Not ExactMatch(itemX.ManufacturerID, ManufacturerID) Then Continue For
					If Not ExactMatch(itemX.LocationID, LocationID) Then Continue For
					If Not ExactMatch(itemX.FilterAssetMatchTypeID, FilterAssetMatchTypeID) Then Continue For
					If Not ExactMatch(itemX.StockCageStockLocationName, StockCageStockLocationName) Then Continue For
					If Not ExactMatch(itemX.ServiceContractID, ServiceContractID) Then Continue For
					If Not ExactMatch(itemX.DestructionApprovedDate, DestructionApprovedDate) Then Continue For
					If Not ExactMatch(itemX.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then Continue For
					If Not ExactMatch(itemX.OriginatorClientID, OriginatorClientID) Then Continue For
					If Not ExactMatch(itemX.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
					If Not ExactMatch(itemX.CompositeOwnerClientID, CompositeOwnerClientID) Then Continue For

					thisItem = itemX 'match found
					Exit For
				End If
				' For a complete entry, a filter it was queried without is skipped, letting a
				' broader cached table serve a narrower request; e.g. an entry cached with no
				' SalesOrderID serves a call for SalesOrderID 42, and ApplyLinq later keeps only
				' that order's rows. AssetTypeID, ConsignmentClientID, FilterAssetMatchTypeID,
				' StockCageStockLocationName and DestructionApprovedDate must always match.
				If itemX.AssetModelID.HasValue AndAlso Not ExactMatch(itemX.AssetModelID, AssetModelID) Then Continue For
				If Not itemX.AssetSerialNo Is Nothing AndAlso Not ExactMatch(itemX.AssetSerialNo, AssetSerialNo) Then Continue For
				If itemX.AssetStatusID.HasValue AndAlso Not ExactMatch(itemX.AssetStatusID, AssetStatusID) Then Continue For
				If Not ExactMatch(itemX.AssetTypeID, AssetTypeID) Then Continue For
				If Not ExactMatch(itemX.ConsignmentClientID, ConsignmentClientID) Then Continue For
				If itemX.SalesOrderID.HasValue AndAlso Not ExactMatch(itemX.SalesOrderID, SalesOrderID) Then Continue For
				If itemX.ManufacturerID.HasValue AndAlso Not ExactMatch(itemX.ManufacturerID, ManufacturerID) Then Continue For
				If itemX.LocationID.HasValue AndAlso Not ExactMatch(itemX.LocationID, LocationID) Then Continue For
				If Not ExactMatch(itemX.FilterAssetMatchTypeID, FilterAssetMatchTypeID) Then Continue For
				If itemX.StockCageStockLocationName <> StockCageStockLocationName Then Continue For
				If itemX.ServiceContractID.HasValue AndAlso Not ExactMatch(itemX.ServiceContractID, ServiceContractID) Then Continue For
				If Not ExactMatch(itemX.DestructionApprovedDate, DestructionApprovedDate) Then Continue For
				If Not itemX.HandlingUnitStockLocationName Is Nothing AndAlso Not ExactMatch(itemX.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then Continue For
				If itemX.OriginatorClientID.HasValue AndAlso Not ExactMatch(itemX.OriginatorClientID, OriginatorClientID) Then Continue For
				If itemX.CriticalFailureCategoryID.HasValue AndAlso Not ExactMatch(itemX.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
				If itemX.CompositeOwnerClientID.HasValue AndAlso Not ExactMatch(itemX.CompositeOwnerClientID, CompositeOwnerClientID) Then Continue For

				thisItem = itemX 'match found
				Exit For
			Next


			' Cached entries always hold MasterData, so this branch runs only when no entry was
			' matched.
			If thisItem.MasterData Is Nothing Then
				' Ticks give the new entry the id that CacheExists looks up.
				thisItem.CacheItemID = Date.Now.Ticks
				thisItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApprovalList)
				thisItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApprovalList)
				thisItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DestructionApprovalList)
				Dim cn As New Framework.Connection
				Dim cmd As SqlClient.SqlCommand
				Dim da As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim thisQueryID As Long = Date.Now.Ticks

				thisItem.Parameters = thisItem.SQLParameters
				Try
					' Shown only on the database path; the outer Finally hides it on every path.
					APSV.ShowDALHourGlass?.Invoke()
					If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
					cmd = New SqlClient.SqlCommand With {
					 .Connection = cn.Conn,
					 .CommandType = CommandType.StoredProcedure,
					 .CommandTimeout = thisItem.QueryTimeout,
					 .CommandText = thisItem.ProcName
					 }
					cmd.Parameters.AddRange(thisItem.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()
					Dim rowCount As Integer = dt.Rows.Count
					' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows
					' is set; if MaxRows has no value the comparison yields Nothing and no
					' truncation happens.
					If rowCount > thisItem.MaxRows Then
						thisItem.IsMaxRows = True
						dt = dt.AsEnumerable().Take(thisItem.MaxRows.Value).CopyToDataTable()
					End If
					thisItem.MasterData = dt
					' Added before Finalise, so an exception earlier in the Try leaves the cache
					' unchanged.
					CacheItemList.Add(thisItem)
					thisItem.Finalise(ErrMessage, thisQueryID)
				Catch SQLException As SqlClient.SqlException
					thisItem.Finalise(ErrMessage, thisQueryID, Nothing, Nothing, SQLException)
				Catch ex As Exception
					thisItem.Finalise(ErrMessage, thisQueryID, Nothing, ex)
				Finally
					If cn IsNot Nothing Then cn.CloseConn()
					cn.Dispose()
					da.Dispose()
				End Try
				' A failed item returns without the max-rows handler or ApplyLinq.
				If Not thisItem.Success Then Return thisItem
			End If
			' Also runs on cache hits, since a reused truncated entry keeps its flag.
			If thisItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(thisItem)
			End If
			' Only the eleven filters that matching could skip are passed; the other five were
			' already matched exactly, so the cached table needs no narrowing on them.
			Return thisItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetStatusID, SalesOrderID, ManufacturerID, LocationID, ServiceContractID, HandlingUnitStockLocationName, OriginatorClientID, CriticalFailureCategoryID, CompositeOwnerClientID)
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace

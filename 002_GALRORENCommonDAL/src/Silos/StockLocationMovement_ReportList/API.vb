' Returns stock location movement report rows from usp_GetStockLocationMovement_ReportList,
' caching each query result per API instance and filtering it in memory on the way out. Get drops
' expired items, then looks for a cached table that can answer the request. A truncated table must
' match every argument, while a complete one need only match both added dates and any filter it
' was queried with itself. On a miss it loads and trims a fresh table and caches it. Each
' successful result then goes through ApplyLinq with the sixteen non-date filters, so a broader
' cached table is narrowed to the request.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocationMovement_ReportList
Public Class API


#Region " Private Fields "

	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocationMovement_ReportList"
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only for exactly one item with this ID; two items created in the same tick
			' would give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region " Public Methods "

	''' <summary>
	''' IsInternal is a plain Boolean defaulting to False, unlike the nullable filters; in the
	''' lookup below, a table cached with False accepts either request value.
	''' </summary>
	Public Overloads Function [Get](Optional AddedFromDate As Date? = Nothing, Optional AddedToDate As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional DispatchOrderNo As Integer? = Nothing, Optional FromHandlingUnitStockLocationName As String = Nothing, Optional FromLocationID As Integer? = Nothing, Optional FromStockLocationStockLocationID As Integer? = Nothing, Optional IsInternal As Boolean = False, Optional ItemStockLocationName As String = Nothing, Optional ItemStockLocationTypeID As Integer? = Nothing, Optional MovementTypeID As Integer? = Nothing, Optional PickListRef As String = Nothing, Optional StockCageOwnerClientID As Integer? = Nothing, Optional StocktakeRef As String = Nothing, Optional ToHandlingUnitStockLocationName As String = Nothing, Optional ToLocationID As Integer? = Nothing, Optional ToStockLocationStockLocationID As Integer? = Nothing) As StockLocationMovement_ReportList.CacheItem

		' Every argument is stored on the item so later requests can be compared against it.
		Dim cachedItem As New StockLocationMovement_ReportList.CacheItem(AddedFromDate, AddedToDate, AddedByUID, ConsignmentClientID, DispatchOrderNo, FromHandlingUnitStockLocationName, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationName, ItemStockLocationTypeID, MovementTypeID, PickListRef, StockCageOwnerClientID, StocktakeRef, ToHandlingUnitStockLocationName, ToLocationID, ToStockLocationStockLocationID)
		cachedItem.ProcName = "usp_GetStockLocationMovement_ReportList"
		cachedItem.RootName = "StockLocationMovement_ReportList"
		cachedItem.RootDisplayName = "StockLocationMovement_ReportList"
		Dim action As String = Nothing
		APSV.LastActivityDateTime = DateTime.Now
		Try
			' clean expired cache
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' The For bound is fixed at the starting Count; TryTake removes from the front of
				' the default queue and Add appends, so each starting item is checked once and
				' expired ones stay out.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
			Next
			' The latest expiry is checked first, and the first acceptable item ends the search.
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)


				' check cache only stores max rows
				If item.IsMaxRows Then
					' A truncated table may lack rows a narrower request needs, so it is reused
					' only when ExactMatch accepts all eighteen pairs, with IsInternal passed as a
					' Boolean?.
					If Not GeneralHelpers.ExactMatch(item.AddedFromDate, AddedFromDate) OrElse Not GeneralHelpers.ExactMatch(item.AddedToDate, AddedToDate) OrElse Not GeneralHelpers.ExactMatch(item.AddedByUID, AddedByUID) OrElse Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse Not GeneralHelpers.ExactMatch(item.DispatchOrderNo, DispatchOrderNo) OrElse Not GeneralHelpers.ExactMatch(item.FromHandlingUnitStockLocationName, FromHandlingUnitStockLocationName) OrElse Not GeneralHelpers.ExactMatch(item.FromLocationID, FromLocationID) OrElse Not GeneralHelpers.ExactMatch(item.FromStockLocationStockLocationID, FromStockLocationStockLocationID) OrElse Not GeneralHelpers.ExactMatch(item.IsInternal, New Boolean?(IsInternal)) OrElse Not GeneralHelpers.ExactMatch(item.ItemStockLocationName, ItemStockLocationName) OrElse Not GeneralHelpers.ExactMatch(item.ItemStockLocationTypeID, ItemStockLocationTypeID) OrElse Not GeneralHelpers.ExactMatch(item.MovementTypeID, MovementTypeID) OrElse Not GeneralHelpers.ExactMatch(item.PickListRef, PickListRef) OrElse Not GeneralHelpers.ExactMatch(item.StockCageOwnerClientID, StockCageOwnerClientID) OrElse Not GeneralHelpers.ExactMatch(item.StocktakeRef, StocktakeRef) OrElse Not GeneralHelpers.ExactMatch(item.ToHandlingUnitStockLocationName, ToHandlingUnitStockLocationName) OrElse Not GeneralHelpers.ExactMatch(item.ToLocationID, ToLocationID) OrElse Not GeneralHelpers.ExactMatch(item.ToStockLocationStockLocationID, ToStockLocationStockLocationID) Then
						Continue For
					End If
					cachedItem = item
					Exit For
				End If

				' A complete table must match both dates, and each other filter is compared only
				' when the cached item had it set, because ApplyLinq narrows the table later.
				' Example: a table cached with MovementTypeID Nothing serves a request for 3,
				' since the IsNot Nothing test short-circuits, while a table cached with 3 goes to
				' ExactMatch against the request's value. IsInternal counts only when cached as
				' True.
				If Not GeneralHelpers.ExactMatch(item.AddedFromDate, AddedFromDate) OrElse Not GeneralHelpers.ExactMatch(item.AddedToDate, AddedToDate) OrElse (item.AddedByUID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AddedByUID, AddedByUID)) OrElse (item.ConsignmentClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) OrElse (item.DispatchOrderNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.DispatchOrderNo, DispatchOrderNo)) OrElse (item.FromHandlingUnitStockLocationName IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.FromHandlingUnitStockLocationName, FromHandlingUnitStockLocationName)) OrElse (item.FromLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.FromLocationID, FromLocationID)) OrElse (item.FromStockLocationStockLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.FromStockLocationStockLocationID, FromStockLocationStockLocationID)) OrElse (item.IsInternal AndAlso Not item.IsInternal = IsInternal) OrElse (item.ItemStockLocationName IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ItemStockLocationName, ItemStockLocationName)) OrElse (item.ItemStockLocationTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ItemStockLocationTypeID, ItemStockLocationTypeID)) OrElse (item.MovementTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.MovementTypeID, MovementTypeID)) OrElse (item.PickListRef IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.PickListRef, PickListRef)) OrElse (item.StockCageOwnerClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.StockCageOwnerClientID, StockCageOwnerClientID)) OrElse (item.StocktakeRef IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.StocktakeRef, StocktakeRef)) OrElse (item.ToHandlingUnitStockLocationName IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ToHandlingUnitStockLocationName, ToHandlingUnitStockLocationName)) OrElse (item.ToLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ToLocationID, ToLocationID)) OrElse (item.ToStockLocationStockLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ToStockLocationStockLocationID, ToStockLocationStockLocationID)) Then
					Continue For
				End If
				cachedItem = item
				Exit For
			Next

			' if cached item not previously found then get from the db
			If cachedItem.MasterData Is Nothing Then

				' On a miss the ID is the current tick count; timeout, expiry minutes and row
				' limit come from APSV.DataLayer for this procedure.
				cachedItem.CacheItemID = DateTime.Now.Ticks
				cachedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ReportList)
				cachedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ReportList)
				cachedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_ReportList)

				Dim dbConn As New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				' The tick count taken before connecting is passed to every Finalise call below.
				Dim now As Long = DateTime.Now.Ticks
				cachedItem.Parameters = cachedItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					' A failed open becomes an exception carrying ConnectionError, so it reaches
					' the general Catch and Finalise like any other failure.
					If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw (New Exception(dbConn.ConnectionError))
					End If
					cmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cachedItem.QueryTimeout, .CommandText = cachedItem.ProcName}
					cmd.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					' check if has reached max rows and so must reduce down to max rows specified only
					Dim rowCount As Integer = dt.Rows.Count
					' Example: with MaxRows 1000, a 1200-row result keeps the first 1000 rows and
					' sets IsMaxRows, so later reuse needs the exact-match branch.
					If rowCount > cachedItem.MaxRows Then
						cachedItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
					End If

					cachedItem.MasterData = dt
					' The item is cached only after a successful fill; an exception before this
					' line keeps it out of the list.
					CacheItemList.Add(cachedItem)
					cachedItem.Finalise(action, now)
				Catch ex As SqlException
					cachedItem.Finalise(action, now, Nothing, Nothing, ex)

				Catch ex As Exception
					cachedItem.Finalise(action, now, Nothing, ex)
				Finally
					If dbConn IsNot Nothing Then
						dbConn.CloseConn()
					End If
					dbConn.Dispose()
					da.Dispose()
				End Try
				' Success is read after Finalise; on failure the item returns as it is, skipping
				' both the max-rows callback and ApplyLinq.
				If Not cachedItem.Success Then
					Return cachedItem
				End If

			End If

			If cachedItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(cachedItem)
			End If

			' Cache hits and fresh loads both pass through ApplyLinq, which gets every filter
			' except the two dates already matched exactly, and its return value is the result.
			Return cachedItem.ApplyLinq(AddedByUID, ConsignmentClientID, DispatchOrderNo, FromHandlingUnitStockLocationName, FromLocationID, FromStockLocationStockLocationID, IsInternal, ItemStockLocationName, ItemStockLocationTypeID, MovementTypeID, PickListRef, StockCageOwnerClientID, StocktakeRef, ToHandlingUnitStockLocationName, ToLocationID, ToStockLocationStockLocationID)

		Finally
			' Hides the busy indicator on every exit, including cache hits where this method never
			' showed it.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

End Class
End Namespace

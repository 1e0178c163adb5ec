' Get answers a filtered review-list query from an in-memory cache of earlier stored-procedure
' results, and goes to SQL Server only when no cached entry covers the request. Each call first
' drops expired entries. It then looks for an entry whose criteria cover the request. On a miss it
' runs the procedure and stores the table in the shared CacheItemList. Either way, ApplyLinq
' narrows the cached table to the requested filters.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_ForeignAssetDecisionReviewList
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' A thread-safe collection lets the expiry sweep take items out and put them back.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_ForeignAssetDecisionReviewList"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	''' <summary>
	''' Ids come from Date.Now.Ticks when an entry is fetched, so the test is for exactly one entry
	''' with that id.
	''' </summary>
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property
	''' <summary>
	''' The new CacheItem built from the arguments is the miss case; if a cached entry covers the
	''' request, it replaces this one.
	''' </summary>
	Public Overloads Function [Get](
		Optional ByVal AssetModelID As Nullable(Of Integer) = Nothing,
		Optional ByVal AssetSerialNo As String = Nothing,
		Optional ByVal AssetStatusID As Nullable(Of Integer) = Nothing,
		Optional ByVal AssetTypeID As Nullable(Of Integer) = Nothing,
		Optional ByVal ConsignmentClientID As Nullable(Of Integer) = Nothing,
		Optional ByVal ForeignAssetDecisionByUID As Nullable(Of Integer) = Nothing,
		Optional ByVal ForeignAssetDecisionDate As Nullable(Of Date) = Nothing,
		Optional ByVal ForeignAssetDecisionID As Nullable(Of Integer) = Nothing,
		Optional ByVal IsLastForeignAssetDecision As Boolean = Nothing,
		Optional ByVal LocationID As Nullable(Of Integer) = Nothing,
		Optional ByVal ServiceContractID As Nullable(Of Integer) = Nothing
	) As CacheItem

		Dim obj As New CacheItem(
				AssetModelID:=AssetModelID,
				AssetSerialNo:=AssetSerialNo,
				AssetStatusID:=AssetStatusID,
				AssetTypeID:=AssetTypeID,
				ConsignmentClientID:=ConsignmentClientID,
				ForeignAssetDecisionByUID:=ForeignAssetDecisionByUID,
				ForeignAssetDecisionDate:=ForeignAssetDecisionDate,
				ForeignAssetDecisionID:=ForeignAssetDecisionID,
				IsLastForeignAssetDecision:=IsLastForeignAssetDecision,
				LocationID:=LocationID,
				ServiceContractID:=ServiceContractID
			)
		With obj
			.ProcName = "usp_GetSalesOrderLine_ForeignAssetDecisionReviewList"
			'Standard Cache Variables - Leave as they are
			.RootName = "SalesOrderLine_ForeignAssetDecisionReviewList"
			.RootDisplayName = "SalesOrderLine_ForeignAssetDecisionReviewList"
		End With
		Dim ErrorMessage As String = Nothing


		' Activity time is stamped before any cache work, on hits as well as misses.
		APSV.LastActivityDateTime = Date.Now
		Try

			' Remove expired items from the cache
			For i As Integer = 1 To CacheItemList.Count
				' The count is read once, and each item is taken and re-added only while
				' unexpired. One pass therefore visits each original entry once; for example, 3
				' entries with 1 expired leave 2.
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			' Try to match up the cache using a linq statement
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				' Entries are tried in descending expiry order, so the one expiring last wins. A
				' truncated (max-rows) entry lacks rows, so it matches only identical criteria.
				If item.IsMaxRows Then
					' Sorry but MaxRows does not let you use GetAll to shortcircuit the next cache get
					' Logic picks up a list which is maxrows exactly the same criteria, regardless of MaxRows setting
					If item.AssetModelID.ExactMatch(AssetModelID) AndAlso
						item.AssetSerialNo.ExactMatch(AssetSerialNo) AndAlso
						item.AssetStatusID.ExactMatch(AssetStatusID) AndAlso
						item.AssetTypeID.ExactMatch(AssetTypeID) AndAlso
						item.ConsignmentClientID.ExactMatch(ConsignmentClientID) AndAlso
						item.ForeignAssetDecisionByUID.ExactMatch(ForeignAssetDecisionByUID) AndAlso
						item.ForeignAssetDecisionDate.ExactMatch(ForeignAssetDecisionDate) AndAlso
						item.ForeignAssetDecisionID.ExactMatch(ForeignAssetDecisionID) AndAlso
						item.IsLastForeignAssetDecision.ExactMatch(IsLastForeignAssetDecision) AndAlso
						item.LocationID.ExactMatch(LocationID) AndAlso
						item.ServiceContractID.ExactMatch(ServiceContractID) Then

						obj = item
						Exit For
					End If
				ElseIf (Not item.AssetModelID.HasValue OrElse item.AssetModelID.ExactMatch(AssetModelID)) AndAlso
						(item.AssetSerialNo Is Nothing OrElse item.AssetSerialNo.ExactMatch(AssetSerialNo)) AndAlso
						(Not item.AssetStatusID.HasValue OrElse item.AssetStatusID.ExactMatch(AssetStatusID)) AndAlso
						(Not item.AssetTypeID.HasValue OrElse item.AssetTypeID.ExactMatch(AssetTypeID)) AndAlso
						(Not item.ConsignmentClientID.HasValue OrElse item.ConsignmentClientID.ExactMatch(ConsignmentClientID)) AndAlso
						(Not item.ForeignAssetDecisionByUID.HasValue OrElse item.ForeignAssetDecisionByUID.ExactMatch(ForeignAssetDecisionByUID)) AndAlso
						(item.ForeignAssetDecisionDate.ExactMatch(ForeignAssetDecisionDate)) AndAlso
						(Not item.ForeignAssetDecisionID.HasValue OrElse item.ForeignAssetDecisionID.ExactMatch(ForeignAssetDecisionID)) AndAlso
						(item.IsLastForeignAssetDecision = IsLastForeignAssetDecision) AndAlso
						(Not item.LocationID.HasValue OrElse item.LocationID.ExactMatch(LocationID)) AndAlso
						(Not item.ServiceContractID.HasValue OrElse item.ServiceContractID.ExactMatch(ServiceContractID)) Then

					' Here a filter left unset on the cached entry holds rows for every value of
					' that column. For example, an entry cached with LocationID unset covers a
					' request for LocationID 5. Date and IsLast must still be equal.
					obj = item
					Exit For
				End If
			Next


			With obj
				' MasterData is still empty only when nothing matched and obj is the new item, so
				' this is the fetch path.
				If obj.MasterData Is Nothing Then
					' STANDARD CACHE FIELDS - Do Not Change
					.CacheItemID = Date.Now.Ticks
					' The timeout, expiry minutes and row limit are looked up per stored procedure
					' from the data layer.
					.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionReviewList)
					.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionReviewList)
					.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionReviewList)

					Dim conn As New Connection
					Dim cmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter : Dim dt As New DataTable
					' The tick stamp taken here is passed to Finalise as the profile id.
					Dim ProfileID As Long = DateTime.Now.Ticks
					.Parameters = .SQLParameters
					Try
						If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()
						' Throwing routes a connection failure into the general catch, so it is
						' finalised like any other error.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

						' Run Query now
						cmd = New SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = obj.QueryTimeout,
							.CommandText = obj.ProcName
						}
						cmd.Parameters.AddRange(.SQLParameters.ToArray)
						da.SelectCommand = cmd
						' BeginLoadData and EndLoadData suspend notifications and constraint
						' checks while the adapter fills the table.
						dt.BeginLoadData() : da.Fill(dt) : dt.EndLoadData()

						' Cache is automatically limited here to the maxrows setting
						If dt.Rows.Count > .MaxRows Then
							' For example, with MaxRows 500 and 620 rows returned, the entry is
							' flagged and only the first 500 rows are kept.
							.IsMaxRows = True
							dt = dt.AsEnumerable.Take(.MaxRows.Value).CopyToDataTable
						End If

						.MasterData = dt
						' Only a successful fill reaches this add, so failed queries are never
						' cached.
						CacheItemList.Add(obj)
						.Finalise(ErrorMessage, ProfileID)
					Catch ex As SqlClient.SqlException
						' Exceptions are not rethrown. Finalise records them, and callers see the
						' outcome through Success.
						.Finalise(ErrorMessage, ProfileID, SqlException:=ex)
					Catch ex As Exception
						.Finalise(ErrorMessage, ProfileID, Exception:=ex)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose() : da.Dispose()
					End Try

					' On failure the unfiltered item is returned at once, carrying its error
					' state.
					If Not .Success Then Return obj

				End If

				If .IsMaxRows Then
					' The hook runs for truncated data whether it came from the cache or a fresh
					' fetch.
					If APSV.HandleDALIsMaxRows IsNot Nothing Then APSV.HandleDALIsMaxRows.Invoke(obj)
				End If

				Return .ApplyLinq(
				AssetModelID:=AssetModelID,
				AssetSerialNo:=AssetSerialNo,
				AssetStatusID:=AssetStatusID,
				AssetTypeID:=AssetTypeID,
				ConsignmentClientID:=ConsignmentClientID,
				ForeignAssetDecisionByUID:=ForeignAssetDecisionByUID,
				ForeignAssetDecisionID:=ForeignAssetDecisionID,
				LocationID:=LocationID,
				ServiceContractID:=ServiceContractID
			)
			End With

		Finally
			' The hourglass is hidden on every exit, including cache hits where it was never
			' shown.
			If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
		End Try
	End Function

End Class
End Namespace

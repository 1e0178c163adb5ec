' Serves sales-order-line data from a stored procedure, keeping each result set in an in-memory
' cache of CacheItem objects shared by all calls on one API instance. Get builds a request item,
' drops expired cache entries, then searches the rest for one whose parameters cover the request.
' Only when none matches does it query the database, store the full result in the cache and
' finalise the item. The caller receives a copy filtered by ApplyLinq, so cached master data is
' never narrowed in place.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReq

#Region "API"
Public Class API

#Region "Variables, Properties & Constructor"

	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Items are removed with TryTake and re-added with Add during eviction, so this collection is
	''' both the store and the work queue for expiry checks.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_IsCheckedInServiceContractReq"

	Public Sub New(appDbCredentials As AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Methods"

	''' <summary>
	'''     Returns a Boolean to indicate whether or not a cached item exists for the given item id
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one cached item has this id; none or duplicates both give
			' False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	'''     Returns a CacheItem object populated with the requested data, either from the database or from a cached version in memory if available.
	''' </summary>
	Public Overloads Function [Get](Optional CheckedInDateFrom As Nullable(Of Date) = Nothing, Optional CheckedInDateTo As Nullable(Of Date) = Nothing, Optional AssetModelID As Nullable(Of Integer) = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Nullable(Of Integer) = Nothing, Optional BadgeClientID As Nullable(Of Integer) = Nothing, Optional ConsignmentClientID As Nullable(Of Integer) = Nothing, Optional LabelClientID As Nullable(Of Integer) = Nothing, Optional ManufacturerID As Nullable(Of Integer) = Nothing, Optional ManufactureYearFrom As Nullable(Of Integer) = Nothing, Optional ManufactureYearTo As Nullable(Of Integer) = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional ReturnReasonID As Nullable(Of Integer) = Nothing) As CacheItem

		Dim returnItem As CacheItem

		' Starts as the request and is replaced by a cached item on a hit; a MasterData of Nothing
		' later marks it as needing a database fetch.
		Dim newItem = New CacheItem(CheckedInDateFrom, CheckedInDateTo, AssetModelID, AssetSerialNo, AssetTypeID, BadgeClientID, ConsignmentClientID, LabelClientID, ManufacturerID, ManufactureYearFrom, ManufactureYearTo, StockCageStockLocationName, ReturnReasonID)

		newItem.ProcName = "usp_GetSalesOrderLine_IsCheckedInServiceContractReq"
		newItem.RootName = "SalesOrderLine_IsCheckedInServiceContractReq"
		newItem.RootDisplayName = "SalesOrderLine_IsCheckedInServiceContractReq"

		Dim errMsg As String = Nothing

		Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try

			''first remove all existing items which have now expired
			For i As Integer = 1 To CacheItemList.Count
				' The loop runs the count taken at its start, so each item present then is taken
				' once and re-added only if still unexpired; for example, three items with one
				' expired leave two.
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			''then get newest item of those remaining
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
				' A truncated item holds only part of the rows, so it is reused only when every
				' parameter matches exactly; filtering it further could silently miss rows.
				If item.IsMaxRows Then
					If Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateFrom, CheckedInDateFrom) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateTo, CheckedInDateTo) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.ManufactureYearFrom, ManufactureYearFrom) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.ManufactureYearTo, ManufactureYearTo) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.StockCageStockLocationName, StockCageStockLocationName) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then

						newItem = item
						Exit For
					End If
				Else
					' For a complete item the date range must match exactly, while a filter the
					' cached item left empty means it holds all values for that field and
					' ApplyLinq can narrow it. For example, cached AssetModelID Nothing with
					' request 5 matches, but cached 5 with request 7 does not.
					If Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateFrom, CheckedInDateFrom) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDateTo, CheckedInDateTo) Then

						''check if filtered fields match
						If Not item.AssetModelID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
							If item.AssetSerialNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
								' AssetTypeID, ConsignmentClientID, the year range and the
								' location name must match exactly because ApplyLinq does not
								' filter on them.
								If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
									If Not item.BadgeClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID) Then
										If Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
											If Not item.LabelClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID) Then
												If Not item.ManufacturerID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID) Then
													If Common.Helpers.GeneralHelpers.ExactMatch(item.ManufactureYearFrom, ManufactureYearFrom) AndAlso _
													 Common.Helpers.GeneralHelpers.ExactMatch(item.ManufactureYearTo, ManufactureYearTo) AndAlso _
													 item.StockCageStockLocationName = StockCageStockLocationName Then
														If Not item.ReturnReasonID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then


															newItem = item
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

			' No cached item matched, so the data comes from the database.
			If newItem.MasterData Is Nothing Then
				newItem.CacheItemID = DateTime.Now.Ticks
				newItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReq)
				newItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReq)
				newItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReq)

				Dim cn As New Connection
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable

				Dim cmd As SqlCommand

				' A second tick value, separate from CacheItemID, identifies this fetch to
				' Finalise.
				Dim itemID = DateTime.Now.Ticks

				newItem.Parameters = newItem.SQLParameters

				Try
					''Open DB connection
					Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

					' A failed open is turned into an exception so the general Catch records it
					' through Finalise like any other failure.
					If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(cn.ConnectionError)
					End If

					''setup DB command
					cmd = New SqlCommand With {
					.Connection = cn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = newItem.QueryTimeout,
					.CommandText = newItem.ProcName
				}
					cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)

					''execute DB command & fill DataTable
					da.SelectCommand = cmd

					' Loading is suspended during Fill and resumed afterwards, which defers
					' notifications and constraint checks until all rows are in.
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					''check if we hit a full quota of records
					If dt.Rows.Count > newItem.MaxRows Then
						newItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(newItem.MaxRows).CopyToDataTable
					End If

					newItem.MasterData = dt
					' The unfiltered table is cached; later requests reach it through the matching
					' loops above.
					CacheItemList.Add(newItem)

					newItem.Finalise(errMsg, itemID, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException

					' Errors are not rethrown; Finalise receives the SQL and general exceptions in
					' different argument slots, and callers inspect Success.
					newItem.Finalise(errMsg, itemID, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception
					newItem.Finalise(errMsg, itemID, Nothing, ex, Nothing, False)
				Finally
					''Close DB connection
					If cn IsNot Nothing Then
						cn.CloseConn()
					End If
					cn.Dispose()
					da.Dispose()
				End Try

				' A failed fetch is returned as is, skipping the max-rows callback and ApplyLinq.
				If Not newItem.Success Then
					returnItem = newItem
					Return returnItem
				End If

			End If

			' Raised for truncated results from the cache as well as fresh ones.
			If newItem.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(newItem)

			' Only the six filters a cached item may leave open are passed, since the others were
			' already required to match.
			returnItem = newItem.ApplyLinq(AssetModelID, AssetSerialNo, BadgeClientID, LabelClientID, ManufacturerID, ReturnReasonID)

		Finally
			' Runs on every path, including cache hits where the hourglass was never shown.
			Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

		Return returnItem

	End Function

#End Region

End Class
#End Region

End Namespace

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReq
Public Class CacheExpiry

End Class

End Namespace

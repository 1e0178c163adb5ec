' Serves client price list rows from a stored procedure through an in-memory cache keyed by the
' filter arguments. API.Get first purges expired entries, then looks for the newest cached result
' whose filters cover the request. Only on a miss does it open a connection, run the procedure
' with CacheItem.SQLParameters, cut the table to the configured row limit and cache it. In both
' cases the chosen item passes through CacheItem.ApplyLinq, which returns a new item holding only
' the rows that match the caller's filters, so a successful call never hands out the cached table.
' APSV hooks mark activity time, show and hide the hourglass and report truncation.
Imports System.Data
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Namespace Silos.ClientPrice_List

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Cache of query results for this API instance. Get rebuilds it on each call by taking and
		''' re-adding every unexpired item, and searches it newest expiry first.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "ClientPrice_List"	'used in the data object model


		''' <summary>
		''' True only when exactly one cached item has the given ID, so both zero matches and
		''' duplicate IDs give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Returns a result for the given filters, from cache when a covering entry exists,
		''' otherwise from the stored procedure. Nothing on an Integer? argument, or False on either
		''' flag, means no filter on that column. FromDate is sent only to the procedure.
		''' </summary>
		Public Function [Get](Optional AssetModelID As Integer? = Nothing,
 Optional AssetTypeID As Integer? = Nothing,
 Optional ClientID As Integer? = Nothing,
 Optional HazardGroupID As Integer? = Nothing,
 Optional InvoiceLineTypeID As Integer? = Nothing,
 Optional SmartMeterGroupID As Integer? = Nothing,
 Optional FromDate As Date? = Nothing,
 Optional HasClientPriceItem As Boolean = Nothing,
 Optional HasNoClientPriceItem As Boolean = Nothing
) As CacheItem

			Dim resultItem As New CacheItem(AssetModelID, AssetTypeID, ClientID, HazardGroupID, InvoiceLineTypeID, SmartMeterGroupID, FromDate, HasClientPriceItem, HasNoClientPriceItem)
			resultItem.ProcName = "usp_GetClientPrice_List" 'NB Has to be the same name in both SP and function
			resultItem.RootName = "ClientPrice_List"
			resultItem.RootDisplayName = "ClientPrice_List" 'to display in any error message
			Dim methodName As String = Nothing 'leave as nothing - it will be populated by the call below 

			APSV.LastActivityDateTime = DateTime.Now

			Try

				'=== Remove all expired items ========================================================

				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					' Each item is taken once and re-added only if its ExpiryDateTime is still in
					' the future. The loop bound is read once, so items re-added here are not
					' taken again in this pass.
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				'=== Seek most recently added merge compatible item in cache ==========================

				For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)

					' A truncated item holds only part of its query's rows, so it may serve only
					' an identical request. Filtering it further could miss rows that lay beyond
					' the limit.
					If item.IsMaxRows Then
						If ExactMatch(item.AssetModelID, AssetModelID) AndAlso
							ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso
							ExactMatch(item.ClientID, ClientID) AndAlso
							ExactMatch(item.HazardGroupID, HazardGroupID) AndAlso
							ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) AndAlso
							ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) AndAlso
							ExactMatch(item.FromDate, FromDate) AndAlso
							ExactMatch(item.HasClientPriceItem, CType(HasClientPriceItem, Boolean?)) AndAlso
							ExactMatch(item.HasNoClientPriceItem, CType(HasNoClientPriceItem, Boolean?)) Then

							resultItem = item : Exit For
						End If

					Else

						' A complete item serves any narrower request: a filter left empty on the
						' cached item matches any requested value, and a set one must match.
						' Example: cached ClientID Nothing and AssetTypeID 5 serves a request for
						' ClientID 7 and AssetTypeID 5, and ApplyLinq then keeps only the ClientID
						' 7 rows. FromDate must match exactly because ApplyLinq does not filter on
						' it.
						If Not item.AssetModelID.HasValue OrElse ExactMatch(item.AssetModelID, AssetModelID) Then
							If Not item.AssetTypeID.HasValue OrElse ExactMatch(item.AssetTypeID, AssetTypeID) Then
								If Not item.ClientID.HasValue OrElse ExactMatch(item.ClientID, ClientID) Then
									If Not item.HazardGroupID.HasValue OrElse ExactMatch(item.HazardGroupID, HazardGroupID) Then
										If Not item.InvoiceLineTypeID.HasValue OrElse ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then
											If Not item.SmartMeterGroupID.HasValue OrElse ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) Then
												If ExactMatch(item.FromDate, FromDate) Then
													' A cached flag of False kept rows either way, so it
													' covers any request. A cached True covers only a
													' request that is also True.
													If Not item.HasClientPriceItem OrElse item.HasClientPriceItem = HasClientPriceItem Then
														If Not item.HasNoClientPriceItem OrElse item.HasNoClientPriceItem = HasNoClientPriceItem Then
															resultItem = item : Exit For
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

				'=== If no suitable item in cache then create one =====================================

				If resultItem.MasterData Is Nothing Then

					' Reaching here means no cached item was chosen, so resultItem is still the
					' new request item.
					resultItem.CacheItemID = DateTime.Now.Ticks	'if we're querying then create a unique id for the item also

					'=== Transfer latest options from disk and/or caller ==================================

					resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice_List)
					' Timeout, expiry minutes and row limit are fetched for this procedure on
					' every query, not held by the API.
					resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice_List)
					resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice_List)

					'=== Execute the SP ===================================================================

					Dim connDAL As New Connection
					Dim command As SqlCommand
					Dim dataAdapter As New SqlDataAdapter
					Dim resultTable As New DataTable
					' A tick stamp passed to Finalise to identify this execution.
					Dim queryId As Long = DateTime.Now.Ticks

					resultItem.Parameters = resultItem.SQLParameters
					Try
						APSV.ShowDALHourGlass?.Invoke()

						' A failed open becomes an exception, so the Catch blocks below record it
						' through Finalise like any other query error.
						If Not connDAL.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(connDAL.ConnectionError)
						End If

						command = New SqlCommand With {
								.Connection = connDAL.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = resultItem.QueryTimeout,
								.CommandText = resultItem.ProcName
							}

						' SQLParameters builds a new list on each read, so this list is separate
						' from the one stored in Parameters above.
						command.Parameters.AddRange(resultItem.SQLParameters.ToArray())

						dataAdapter.SelectCommand = command
						' BeginLoadData suspends notifications, index upkeep and constraint checks
						' while Fill loads rows, and EndLoadData restores them.
						resultTable.BeginLoadData()
						dataAdapter.Fill(resultTable)
						resultTable.EndLoadData()

						' Rows beyond MaxRows are dropped and the item is flagged. Example: with
						' MaxRows 1000 and 1250 rows returned, the first 1000 are kept and
						' IsMaxRows is True. With MaxRows 0, Take yields nothing and
						' CopyToDataTable throws, which the general Catch records.
						If resultTable.Rows.Count > resultItem.MaxRows Then
							resultItem.IsMaxRows = True
							resultTable = resultTable.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
						End If

						resultItem.MasterData = resultTable

						' The item enters the cache only after the load succeeded, and before
						' Finalise runs.
						CacheItemList.Add(resultItem)

						resultItem.Finalise(methodName, queryId)

					Catch ex As SqlException
						' SQL errors go to Finalise as the fifth argument and other errors as the
						' fourth.
						resultItem.Finalise(methodName, queryId, , , ex)

					Catch ex As Exception
						resultItem.Finalise(methodName, queryId, , ex)

					Finally
						' Runs on every path, so the connection is closed and the adapter released
						' even when opening or filling fails.
						connDAL?.CloseConn()
						connDAL.Dispose()
						dataAdapter.Dispose()
					End Try

					'=== Return empty object if query unsuccessful =========================================

					If resultItem.Success = False Then Return resultItem

				End If

				' A failed query has already returned, unfiltered. A truncated result, fresh or
				' cached, raises the handler on each Get.
				If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

				' The caller gets a new item from ApplyLinq, never the cached one. FromDate is not
				' passed because it already matched exactly.
				Return resultItem.ApplyLinq(AssetModelID, AssetTypeID, ClientID, HazardGroupID, InvoiceLineTypeID, SmartMeterGroupID, HasClientPriceItem, HasNoClientPriceItem)

			Finally
				' Runs on every exit, including cache hits where the hourglass was never shown and
				' exceptions raised during the purge or search.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function
	End Class

	Public Class CacheExpiry
	End Class

	''' <summary>
	''' Holds one query's filter arguments and result table, and derives narrower copies of itself
	''' through ApplyLinq. The three Overloads properties hide base members of the same name.
	''' </summary>
	Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property AssetModelID As Integer?
		Public Property AssetTypeID As Integer?
		Public Property ClientID As Integer?
		Public Property HazardGroupID As Integer?
		Public Property InvoiceLineTypeID As Integer?
		Public Property SmartMeterGroupID As Integer?

		Public Overloads Property FromDate As Date?
		Public Overloads Property HasClientPriceItem As Boolean
		Public Overloads Property HasNoClientPriceItem As Boolean

		''' <summary>
		''' Builds nine new parameters on each read from the current property values.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
			Get

				'=== If the SP's argument list changes then update this function ===
				'=== NB No ELSE clause or parameters array is cleared =============

				Return New List(Of SqlParameter) From {
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HasClientPriceItem", SqlDbType.Bit, ParameterDirection.Input, HasClientPriceItem),
				 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HasNoClientPriceItem", SqlDbType.Bit, ParameterDirection.Input, HasNoClientPriceItem)
 }
			End Get
		End Property

		''' <summary>
		''' A separate copy of SQLParameters. ApplyLinq checks only whether it has entries to decide
		''' whether to filter.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim linqParams = New List(Of SqlParameter)
				linqParams.AddRange(Me.SQLParameters)
				Return linqParams
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(AssetModelID As Integer?,
 AssetTypeID As Integer?,
 ClientID As Integer?,
 HazardGroupID As Integer?,
 InvoiceLineTypeID As Integer?,
 SmartMeterGroupID As Integer?,
 FromDate As Date?,
 HasClientPriceItem As Boolean,
 HasNoClientPriceItem As Boolean
)
			Me.AssetModelID = AssetModelID
			Me.AssetTypeID = AssetTypeID
			Me.ClientID = ClientID
			Me.HazardGroupID = HazardGroupID
			Me.InvoiceLineTypeID = InvoiceLineTypeID
			Me.SmartMeterGroupID = SmartMeterGroupID
			Me.FromDate = FromDate
			Me.HasClientPriceItem = HasClientPriceItem
			Me.HasNoClientPriceItem = HasNoClientPriceItem

		End Sub

		Public Function ApplyLinq(AssetModelID As Integer?,
 AssetTypeID As Integer?,
 ClientID As Integer?,
 HazardGroupID As Integer?,
 InvoiceLineTypeID As Integer?,
 SmartMeterGroupID As Integer?,
 HasClientPriceItem As Boolean,
 HasNoClientPriceItem As Boolean
) As CacheItem
			' Starts from this item's values and then overwrites the filters with the requested
			' ones. Only FromDate keeps this item's value.
			Dim newItem As New CacheItem(Me.AssetModelID, Me.AssetTypeID, Me.ClientID, Me.HazardGroupID, Me.InvoiceLineTypeID, Me.SmartMeterGroupID, FromDate, Me.HasClientPriceItem, Me.HasNoClientPriceItem)

			newItem.AssetModelID = AssetModelID
			newItem.AssetTypeID = AssetTypeID
			newItem.ClientID = ClientID
			newItem.HazardGroupID = HazardGroupID
			newItem.InvoiceLineTypeID = InvoiceLineTypeID
			newItem.SmartMeterGroupID = SmartMeterGroupID
			newItem.HasClientPriceItem = HasClientPriceItem
			newItem.HasNoClientPriceItem = HasNoClientPriceItem

			'=== Attributes to carry over from original item ======================================

			newItem.CacheItemID = CacheItemID
			' Cache identity, expiry, names and the truncation flag carry over. QueryTimeout and
			' MaxRows are not copied.
			newItem.CacheExpiryMins = CacheExpiryMins
			newItem.ExpiryDateTime = ExpiryDateTime
			newItem.ProcName = ProcName
			newItem.RootName = RootName
			newItem.RootDisplayName = RootDisplayName
			newItem.IsMaxRows = IsMaxRows

			' When parameters are present the rows are filtered. Otherwise the whole table is
			' copied.
			If (Not Me.LinqParameters Is Nothing) AndAlso Me.LinqParameters.Count > 0 Then

				' A Nothing value or a False flag on the new item leaves that column unfiltered.
				' Example: ClientID 7 with HasClientPriceItem True keeps only rows whose
				' Fields.CLIENTID column is 7 and whose Fields.HASCLIENTPRICEITEM column is True.
				Dim results As IEnumerable(Of DataRow)
				Try
					' ToList runs the query here. An error from Field (for example DBNull read as
					' Boolean) surfaces inside this Try, not at Count or CopyToDataTable below.
					results = (From row In Me.MasterData
					  Where True _
								 AndAlso (Not newItem.AssetModelID.HasValue OrElse (row.Field(Of Integer?)(Fields.ASSETMODELID) = newItem.AssetModelID)) _
								 AndAlso (Not newItem.AssetTypeID.HasValue OrElse (row.Field(Of Integer?)(Fields.ASSETTYPEID) = newItem.AssetTypeID)) _
								 AndAlso (Not newItem.ClientID.HasValue OrElse (row.Field(Of Integer?)(Fields.CLIENTID) = newItem.ClientID)) _
								 AndAlso (Not newItem.HazardGroupID.HasValue OrElse (row.Field(Of Integer?)(Fields.HAZARDGROUPID) = newItem.HazardGroupID)) _
								 AndAlso (Not newItem.InvoiceLineTypeID.HasValue OrElse (row.Field(Of Integer?)(Fields.INVOICELINETYPEID) = newItem.InvoiceLineTypeID)) _
								 AndAlso (Not newItem.SmartMeterGroupID.HasValue OrElse (row.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = newItem.SmartMeterGroupID)) _
								 AndAlso (newItem.HasClientPriceItem = False OrElse (newItem.HasClientPriceItem AndAlso (row.Field(Of Boolean)(Fields.HASCLIENTPRICEITEM) = True))) _
								 AndAlso (newItem.HasNoClientPriceItem = False OrElse (newItem.HasNoClientPriceItem AndAlso (row.Field(Of Boolean)(Fields.HASNOCLIENTPRICEITEM) = True))) _
					  Select row).ToList()

				Catch ex As Exception
					' Wraps any filtering error and keeps the original as InnerException.
					Throw New Exception("Linq filtering exception for ClientPrice_List", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so no match yields Clone instead:
				' an empty table with the same columns. Either way the new item owns a new table.
				If Not results Is Nothing AndAlso results.Count > 0 Then
					newItem.MasterData = results.CopyToDataTable
				Else
					newItem.MasterData = Me.MasterData.Clone
				End If

			Else

				' Copy duplicates both schema and rows, so the new item does not share the cached
				' table.
				newItem.MasterData = Me.MasterData.Copy

			End If

			Return newItem
		End Function

	End Class

End Namespace

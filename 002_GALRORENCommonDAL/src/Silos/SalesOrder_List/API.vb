' Serves sales order list queries from an in-memory cache, and calls a stored procedure when no
' cached result can answer the request. Get first drops expired entries, then looks for a cached
' entry whose filters cover the request, and fetches and caches a new one if none does. The shared
' CacheItemList is the only state kept between calls. Whether reused or new, the entry goes
' through ApplyLinq, which narrows the loosely matched filters in memory before the result is
' returned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrder_List
Public Class CacheExpiry

End Class
Public Class API
	''' <summary>
	''' Used only to open the connection when Get has to query the database.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Initializes a new instance of the <see cref="API"/> class.
	''' </summary>
	''' <param name="appDbCredentials">Credentials for App to access Standard GALROREN Database</param>
	''' <remarks>
	''' API Initialisation
	''' </remarks>
	''' <example>
	''' clsAPI_SalesOrder_List = New Silo.API(_appCredentials.galrorenAppDBCredentials)
	''' </example>
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	''' <summary>
	''' Shared by every Get call on this instance. Entries are added only after their data has
	''' loaded.
	''' </summary>
	Private __CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
		Get
			Return __CacheItemList
		End Get
		Set
			__CacheItemList = Value
		End Set
	End Property
	Private __CacheName As String = "SalesOrder_List"
	Friend Property CacheName As String
		Get
			Return __CacheName
		End Get
		Set
			__CacheName = Value
		End Set
	End Property
	''' <summary>
	''' Returns True only when exactly one entry has this ID, so zero or several matches give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
	Public Function [Get](
		Optional DeliveryFromDate As DateTime? = Nothing,
		Optional DeliveryToDate As DateTime? = Nothing,
		Optional ConsignmentClientID As Integer? = Nothing,
		Optional OriginatorClientID As Integer? = Nothing,
		Optional FilterSalesOrderStatusID As Integer? = Nothing,
		Optional LocationID As Integer? = Nothing,
		Optional DBSearchText As String = Nothing,
		Optional IsChargeable As Boolean = False,
		Optional SalesOrderTypeID As Integer? = Nothing,
		Optional SalesOrderLoadID As Integer? = Nothing,
		Optional ClientInvoiceGroupID As Integer? = Nothing,
		Optional ClientInvoiceGroupTypeID As Integer? = Nothing
	) As CacheItem
		Dim CacheItem = New CacheItem(DeliveryFromDate, DeliveryToDate, ConsignmentClientID, OriginatorClientID, FilterSalesOrderStatusID, LocationID, DBSearchText, IsChargeable, SalesOrderTypeID, SalesOrderLoadID, ClientInvoiceGroupID, ClientInvoiceGroupTypeID)
		CacheItem.ProcName = "usp_GetSalesOrder_List"
		CacheItem.RootName = "SalesOrder_List"
		CacheItem.RootDisplayName = "SalesOrder_List"
		Dim dt As DataTable = Nothing
		APSV.LastActivityDateTime = DateTime.Now
		Try

			' Count is read once. The collection's default queue is first-in first-out, so each
			' entry present is taken once and re-added at the back only if it has not expired. For
			' example, three entries with one expired leave two.
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
			Next

			' Latest expiry first, so the freshest matching entry wins.
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A truncated result lacks rows and cannot be narrowed later, so every filter must
				' match exactly.
				If cachedItem.IsMaxRows Then
					If ExactMatch(cachedItem.DeliveryFromDate, DeliveryFromDate) AndAlso
						ExactMatch(cachedItem.DeliveryToDate, DeliveryToDate) AndAlso
						ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso
						ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) AndAlso
						ExactMatch(cachedItem.FilterSalesOrderStatusID, FilterSalesOrderStatusID) AndAlso
						ExactMatch(cachedItem.LocationID, LocationID) AndAlso
						ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
						ExactMatch(cachedItem.IsChargeable, IsChargeable) AndAlso
						ExactMatch(cachedItem.SalesOrderTypeID, SalesOrderTypeID) AndAlso
						ExactMatch(cachedItem.SalesOrderLoadID, SalesOrderLoadID) AndAlso
						ExactMatch(cachedItem.ClientInvoiceGroupID, ClientInvoiceGroupID) AndAlso
						ExactMatch(cachedItem.ClientInvoiceGroupTypeID, ClientInvoiceGroupTypeID) Then
						CacheItem = cachedItem
						Exit For
					End If
				Else
					' For a complete result, the dates, status and search text must be equal. Each
					' other filter matches when the cached entry had no value for it, since it
					' then holds a superset. For example, a cached entry with no
					' ConsignmentClientID serves a request for client 42, while one cached for 42
					' does not serve 7. A cached IsChargeable of False matches either request
					' value.
					If ExactMatch(cachedItem.DeliveryFromDate, DeliveryFromDate) AndAlso
						ExactMatch(cachedItem.DeliveryToDate, DeliveryToDate) AndAlso
						(Not cachedItem.ConsignmentClientID.HasValue OrElse ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID)) AndAlso
						(Not cachedItem.OriginatorClientID.HasValue OrElse ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID)) AndAlso
						ExactMatch(cachedItem.FilterSalesOrderStatusID, FilterSalesOrderStatusID) AndAlso
						(Not cachedItem.LocationID.HasValue OrElse ExactMatch(cachedItem.LocationID, LocationID)) AndAlso
						cachedItem.DBSearchText = DBSearchText AndAlso
						(Not cachedItem.IsChargeable OrElse cachedItem.IsChargeable = IsChargeable) AndAlso
						(Not cachedItem.SalesOrderTypeID.HasValue OrElse ExactMatch(cachedItem.SalesOrderTypeID, SalesOrderTypeID)) AndAlso
						(Not cachedItem.SalesOrderLoadID.HasValue OrElse ExactMatch(cachedItem.SalesOrderLoadID, SalesOrderLoadID)) AndAlso
						(Not cachedItem.ClientInvoiceGroupID.HasValue OrElse ExactMatch(cachedItem.ClientInvoiceGroupID, ClientInvoiceGroupID)) AndAlso
						(Not cachedItem.ClientInvoiceGroupTypeID.HasValue OrElse ExactMatch(cachedItem.ClientInvoiceGroupTypeID, ClientInvoiceGroupTypeID)) Then
						CacheItem = cachedItem
						Exit For
					End If
				End If
			Next

			' A reused entry already has data, since entries are added to the list only after
			' MasterData is set.
			If CacheItem.MasterData Is Nothing Then
				' The tick count becomes the ID that CacheExists looks up.
				CacheItem.CacheItemID = DateTime.Now.Ticks
				CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
				CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
				CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_List)
				Using conn As New GALROREN.Common.DAL.Framework.Connection
					Dim sqlComm As SqlCommand
					Using da As New SqlDataAdapter
						dt = New DataTable
						Dim exceptionGuid As String = Nothing
						Dim sqlAuditId As Long = DateTime.Now.Ticks
						CacheItem.Parameters = CacheItem.SQLParameters
						Try
							APSV.ShowDALHourGlass?.Invoke()
							' Throwing sends the connection failure to the general catch, so
							' Finalise records it like any other error.
							If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
								Throw New Exception(conn.ConnectionError)
							End If
							sqlComm = New SqlCommand With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = CacheItem.QueryTimeout,
								.CommandText = CacheItem.ProcName
							}
							sqlComm.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
							da.SelectCommand = sqlComm
							dt.BeginLoadData()
							da.Fill(dt)
							dt.EndLoadData()
							' If MaxRows is Nothing, the comparison yields Nothing, which If
							' treats as False, so no truncation happens. With 5000 rows and
							' MaxRows 1000, the first 1000 rows are kept and the entry is flagged.
							If dt.Rows.Count > CacheItem.MaxRows Then
								CacheItem.IsMaxRows = True
								dt = dt.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
							End If
							CacheItem.MasterData = dt
							' The entry is cached only when the fill succeeded. Failures never
							' reach this line.
							CacheItemList.Add(CacheItem)
							CacheItem.Finalise(exceptionGuid, sqlAuditId)
						Catch sqlex As SqlException
							' SQL errors go to a different argument of Finalise than other
							' exceptions.
							CacheItem.Finalise(exceptionGuid, sqlAuditId, Nothing, Nothing, sqlex)
						Catch ex As Exception
							CacheItem.Finalise(exceptionGuid, sqlAuditId, Nothing, ex)
						Finally
							conn?.CloseConn()
						End Try
					End Using
				End Using
				' A failed fetch is returned as it is, skipping the max rows handler and
				' ApplyLinq.
				If Not CacheItem.Success Then
					Return CacheItem
				End If
			End If
			If CacheItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
			End If
			' Only the filters that loose matching may ignore are passed, since the dates, status
			' and search text already matched exactly.
			Return CacheItem.ApplyLinq(ConsignmentClientID, OriginatorClientID, LocationID, IsChargeable, SalesOrderTypeID, SalesOrderLoadID, ClientInvoiceGroupID, ClientInvoiceGroupTypeID)
		Finally
			' Runs on every exit, including cache hits where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace

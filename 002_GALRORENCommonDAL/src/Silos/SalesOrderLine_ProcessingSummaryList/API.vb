Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ProcessingSummaryList
Partial Public Class API


	Private ReadOnly _appDbCredentials As AppDBCredentials


	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)


	Friend Property CacheName As String = "SalesOrderLine_ProcessingSummaryList"


	''' <summary>
	''' True only when exactly one cached item carries this ID.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property


	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		MyBase.New
		Me._appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](
					Optional DateFrom As Date? = Nothing,
					Optional DateTo As Date? = Nothing,
					Optional AssetModelID As Integer? = Nothing,
					Optional AssetTypeID As Integer? = Nothing,
					Optional ConsignmentClientID As Integer? = Nothing,
					Optional ServiceContractID As Integer? = Nothing,
					Optional ServiceTypeID As Integer? = Nothing
				) As CacheItem

		' This starts with no MasterData. It gets data only from a cached match or the query
		' below, which is what the test further down relies on.
		Dim matchItem = New CacheItem(DateFrom, DateTo,
			   AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID
			  )
		matchItem.ProcName = "usp_GetSalesOrderLine_ProcessingSummaryList"
		matchItem.RootName = "SalesOrderLine_ProcessingSummaryList"
		matchItem.RootDisplayName = "SalesOrderLine_ProcessingSummaryList"

		Dim errMessage As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			'first ensure that we do not have any expired cache items floating around
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
			Next

			'next - if we arent forcing a refresh, then find a potential match from the cache
			'for each cached item in the CacheItemList, test whether the current request matches - isMatch
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

				'if we had queried with MaxRows earlier, then only use the cache if uesr requesting maxrows with same params
				If item.IsMaxRows Then
					' A truncated result lacks the rows past MaxRows, so it is reused only when
					' every parameter passes ExactMatch.
					If Not item.DateFrom.ExactMatch(DateFrom) OrElse
						Not item.DateTo.ExactMatch(DateTo) OrElse
						Not item.AssetModelID.ExactMatch(AssetModelID) OrElse
						Not item.AssetTypeID.ExactMatch(AssetTypeID) OrElse
						Not item.ConsignmentClientID.ExactMatch(ConsignmentClientID) OrElse
						Not item.ServiceContractID.ExactMatch(ServiceContractID) OrElse
						Not item.ServiceTypeID.ExactMatch(ServiceTypeID) Then
						Continue For
					End If
					matchItem = item
					Exit For
				End If

				'does the date range match?
				'if nothing/nullable passed, then send nothing/nullable to db
				If item.DateFrom.ExactMatch(DateFrom) AndAlso
					 item.DateTo.ExactMatch(DateTo) Then

					'does the filter match?
					'as the filter may match but be more extensive than the request
					'we can use the filter, but we must still query the db in case we are imissing some results
					'within the date range

					If item.AssetModelID Is Nothing OrElse item.AssetModelID.ExactMatch(AssetModelID) Then

						' An item cached with no asset type or asset model filter can serve a
						' narrower request, because ApplyLinq narrows its rows on return.
						If item.AssetTypeID Is Nothing OrElse item.AssetTypeID.ExactMatch(AssetTypeID) Then

							' These three must match exactly because only AssetModelID and
							' AssetTypeID are passed to ApplyLinq on return.
							If item.ConsignmentClientID.ExactMatch(ConsignmentClientID) AndAlso
								item.ServiceContractID.ExactMatch(ServiceContractID) AndAlso
								item.ServiceTypeID.ExactMatch(ServiceTypeID) Then
								matchItem = item
								Exit For

							End If
						End If
					End If

				End If
			Next

			If matchItem.MasterData Is Nothing Then

				' The ID is the current tick count, which CacheExists looks up.
				matchItem.CacheItemID = DateTime.Now.Ticks
				matchItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingSummaryList)
				matchItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingSummaryList)
				matchItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingSummaryList)

				Dim SQLConn As New Connection
				Dim dataAdapter As New SqlDataAdapter
				Dim cmnd As SqlCommand
				Dim dt As New DataTable
				Dim statID As Long = DateTime.Now.Ticks

				'set the sql params
				matchItem.Parameters = matchItem.SQLParameters

				Try

					APSV.ShowDALHourGlass?.Invoke()

					If Not SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New System.Exception(SQLConn.ConnectionError)
					End If

					cmnd = New SqlCommand With {.Connection = SQLConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = matchItem.QueryTimeout, .CommandText = matchItem.ProcName}
					cmnd.Parameters.AddRange(matchItem.SQLParameters.ToArray)
					dataAdapter.SelectCommand = cmnd
					dt.BeginLoadData()
					dataAdapter.Fill(dt)
					dt.EndLoadData()

					' For example, with MaxRows 500 and 620 rows returned, only the first 500 are
					' kept and the item is marked IsMaxRows.
					If dt.Rows.Count > matchItem.MaxRows Then
						matchItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(matchItem.MaxRows).CopyToDataTable
					End If

					matchItem.MasterData = dt
					CacheItemList.Add(matchItem)
					matchItem.Finalise(errMessage, statID, Nothing, Nothing, Nothing, False)
				Catch sex As SqlException
					matchItem.Finalise(errMessage, statID, Nothing, Nothing, sex, False)
				Catch ex As Exception
					matchItem.Finalise(errMessage, statID, Nothing, ex, Nothing, False)
				Finally

					If SQLConn IsNot Nothing Then
						SQLConn.CloseConn()
					End If
					SQLConn.Dispose()
					dataAdapter.Dispose()

				End Try

				' A failed fetch is returned without the ApplyLinq step.
				If Not matchItem.Success Then
					Return matchItem
				End If

			End If

			' This runs for both fresh and cached truncated results.
			If matchItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(matchitem)
			End If

			Return matchItem.ApplyLinq(AssetModelID, AssetTypeID)

		Finally

			' This runs on every return path, including cache hits where the hourglass was never
			' shown.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function



' <summary>
' Caches stored-procedure results per filter combination in this instance's collection. Callers
' get filtered copies; the cached tables themselves are never filtered.
' </summary>


    



End Class

End Namespace

' Fetches a summary of checked-in sales order lines and their service contract requirements, keyed
' by optional asset type and client ids. It caches results in memory the same way the service
' contract list does. Get sweeps expired entries, looks for a reusable entry, and on a miss runs
' the stored procedure, caps the rows and caches them. Every result is returned through ApplyLinq
' with both requested ids.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String

	''' <summary>
	''' False when no entry or more than one entry carries the id.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		CacheName = "SalesOrderLine_IsCheckedInServiceContractReqSummary"
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
		Dim requestItem As New CacheItem(AssetTypeID, ConsignmentClientID)
		requestItem.ProcName = "usp_GetSalesOrderLine_IsCheckedInServiceContractReqSummary"
		requestItem.RootName = "SalesOrderLine_IsCheckedInServiceContractReqSummary"
		requestItem.RootDisplayName = "SalesOrderLine_IsCheckedInServiceContractReqSummary"
		Dim errorMessage As String = Nothing
		APSV.LastActivityDateTime = Now
		Try
			Dim expiredItem As CacheItem
			' Each entry is taken once and re-added only if it has not yet expired.
			For i As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
			Next

			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A truncated entry is reused only when both ids match the request.
				If cachedItem.IsMaxRows Then
					If GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
						requestItem = cachedItem
						Exit For
					End If
				ElseIf (cachedItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID)) AndAlso (cachedItem.ConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID)) Then
					requestItem = cachedItem
					Exit For
				End If
			Next

			If requestItem.MasterData Is Nothing Then
				requestItem.CacheItemID = Now.Ticks
				requestItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReqSummary)
				requestItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReqSummary)
				requestItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_IsCheckedInServiceContractReqSummary)
				Dim dbConnection As New Connection
				Dim command As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim table As New DataTable
				Dim id As Long = Now.Ticks
				requestItem.Parameters = requestItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dbConnection.ConnectionError)
					End If
					command = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = requestItem.QueryTimeout, .CommandText = requestItem.ProcName}
					command.Parameters.AddRange(requestItem.SQLParameters.ToArray())
					adapter.SelectCommand = command
					table.BeginLoadData()
					adapter.Fill(table)
					table.EndLoadData()
					' If more rows come back than MaxRows allows, only the first MaxRows are kept
					' and IsMaxRows is set. A MaxRows of Nothing never truncates.
					If table.Rows.Count > requestItem.MaxRows Then
						requestItem.IsMaxRows = True
						table = table.AsEnumerable().Take(requestItem.MaxRows.Value).CopyToDataTable()
					End If
					requestItem.MasterData = table
					CacheItemList.Add(requestItem)
					requestItem.Finalise(errorMessage, id, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					requestItem.Finalise(errorMessage, id, Nothing, Nothing, ex, False)
				Catch ex As Exception
					requestItem.Finalise(errorMessage, id, Nothing, ex, Nothing, False)
				Finally
					If dbConnection IsNot Nothing Then
						dbConnection.CloseConn()
					End If
					dbConnection.Dispose()
					adapter.Dispose()
				End Try
				' When the load fails, the item is returned as is, with no filtering and no cache
				' entry.
				If Not requestItem.Success Then
					Return requestItem
				End If
			End If

			If requestItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(requestItem)
			End If
			' Both requested ids are passed so that a broader cached entry is narrowed to this
			' request.
			Return requestItem.ApplyLinq(AssetTypeID, ConsignmentClientID)
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class

Public Class CacheExpiry
End Class
End Namespace

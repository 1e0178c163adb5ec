' Serves the destruction-certificate list from a shared in-memory cache. The stored procedure runs
' only when no cached result can answer the request. Get wraps the seven filters in a CacheItem
' and drops expired entries from CacheItemList. It then searches the remaining entries, newest
' expiry first. On a miss it fills a DataTable from the database and caches it. Either way it
' hands the cached item to ApplyLinq, so the caller gets a filtered copy and the cached table
' keeps all its rows.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_List
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared by every call to Get on this instance; entries are added on a cache miss and removed
	''' only by the expiry sweep in Get.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Friend Property CacheName As String = "DestructionCertificate_List"
	''' <summary>
	''' True only when exactly one cached entry carries this ID.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional DBSearchText As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional DestroyedDateFrom As Date? = Nothing, Optional DestroyedDateTo As Date? = Nothing, Optional DestructionCertificateStatusID As Integer? = Nothing, Optional SalesOrderNo As Integer? = Nothing) As CacheItem
		Dim newCacheItem As New CacheItem(DBSearchText, AssetTypeID, ConsignmentClientID, DestroyedDateFrom, DestroyedDateTo, DestructionCertificateStatusID, SalesOrderNo)
		newCacheItem.ProcName = "usp_GetDestructionCertificate_List"
		newCacheItem.RootName = "DestructionCertificate_List"
		newCacheItem.RootDisplayName = "DestructionCertificate_List"
		Dim userHelpText As String = Nothing

		APSV.LastActivityDateTime = Now

		Try

			' The count is read once, so each entry present at the start is taken once; unexpired
			' ones go back on the end and expired ones are simply not re-added.
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next

			' get the latest expiry date to ensure the non-expired cache item is used, not an expired one
			For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A truncated result lacks rows, so it can only answer a request whose every
				' filter matches it exactly.
				If cachedItem.IsMaxRows Then
					If cachedItem.DBSearchText.ExactMatch(DBSearchText) AndAlso
						 cachedItem.AssetTypeID.ExactMatch(AssetTypeID) AndAlso
						 cachedItem.ConsignmentClientID.ExactMatch(ConsignmentClientID) AndAlso
						 cachedItem.DestroyedDateFrom.ExactMatch(DestroyedDateFrom) AndAlso
						 cachedItem.DestroyedDateTo.ExactMatch(DestroyedDateTo) AndAlso
						 cachedItem.DestructionCertificateStatusID.ExactMatch(DestructionCertificateStatusID) AndAlso
						 cachedItem.SalesOrderNo.ExactMatch(SalesOrderNo) Then
						newCacheItem = cachedItem
						Exit For
					End If
				ElseIf cachedItem.DBSearchText = DBSearchText AndAlso
					 If(cachedItem.AssetTypeID Is Nothing, True, cachedItem.AssetTypeID.ExactMatch(AssetTypeID)) AndAlso
					 If(cachedItem.ConsignmentClientID Is Nothing, True, cachedItem.ConsignmentClientID.ExactMatch(ConsignmentClientID)) AndAlso
					 cachedItem.DestroyedDateFrom.ExactMatch(DestroyedDateFrom) AndAlso
					 cachedItem.DestroyedDateTo.ExactMatch(DestroyedDateTo) AndAlso
					 If(cachedItem.DestructionCertificateStatusID Is Nothing, True, cachedItem.DestructionCertificateStatusID.ExactMatch(DestructionCertificateStatusID)) AndAlso
					 cachedItem.SalesOrderNo.ExactMatch(SalesOrderNo) Then
					newCacheItem = cachedItem
					Exit For
				End If
			Next

			' MasterData is still Nothing only when no cached entry was chosen, so the database
			' must be queried.
			If newCacheItem.MasterData Is Nothing Then
				' Ticks at creation give each entry its ID for CacheExists.
				newCacheItem.CacheItemID = Date.Now.Ticks
				newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionCertificate_List)
				newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionCertificate_List)
				newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionCertificate_List)


				Dim l_Conn As New Connection
				Dim l_cmd As SqlClient.SqlCommand
				Dim l_dAdp As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim eventID As Long = Date.Now.Ticks
				newCacheItem.Parameters = newCacheItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not l_Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(l_Conn.ConnectionError)
					End If

					l_cmd = New SqlClient.SqlCommand With {.Connection = l_Conn.Conn,
							.CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}

					l_cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
					l_dAdp.SelectCommand = l_cmd

					' load data
					dt.BeginLoadData()
					l_dAdp.Fill(dt)
					dt.EndLoadData()

					Dim rowCount As Integer = dt.Rows.Count
					' Example: MaxRows 500 and 620 rows returned gives IsMaxRows True and keeps
					' the first 500 rows, so the exact-match rule above applies to this entry.
					If rowCount > newCacheItem.MaxRows Then
						newCacheItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
					End If
					newCacheItem.MasterData = dt
					' The entry is cached before Finalise runs.
					CacheItemList.Add(newCacheItem)

					newCacheItem.Finalise(userHelpText, eventID, Nothing, Nothing, Nothing, False)

				Catch SQLex As SqlClient.SqlException
					newCacheItem.Finalise(userHelpText, eventID, Nothing, Nothing, SQLex, False)
				Catch ex As Exception
					newCacheItem.Finalise(userHelpText, eventID, Nothing, ex, Nothing, False)
				Finally
					l_Conn?.CloseConn()
					l_Conn.Dispose()
					l_dAdp.Dispose()
				End Try

				' On failure the unfiltered item is returned so the caller sees its error state.
				If Not newCacheItem.Success Then Return newCacheItem
			End If

			If newCacheItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
			End If
			' ApplyLinq builds a new item, so the cached entry's MasterData is never narrowed.
			Return newCacheItem.ApplyLinq(AssetTypeID, ConsignmentClientID, DestructionCertificateStatusID)
		Finally
			' Runs on every exit, including the early return above.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace

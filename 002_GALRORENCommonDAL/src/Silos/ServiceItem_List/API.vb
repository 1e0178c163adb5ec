' Returns service item rows for a service contract, serving them from an in-memory cache where
' possible. Get first drops expired cache entries and then looks for a cached result that can
' cover the request. On a miss it runs the stored procedure, truncates oversized results and adds
' the new entry to the cache. Every result, cached or fresh, passes through ApplyLinq, which
' narrows it to the requested type and active filter and returns a new item, so callers never
' receive the cached table itself.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports GALROREN.Common.Framework.Repository

Namespace Silos.ServiceItem_List

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared by all Get calls on this instance; besides the expiry purge in Get, it is also
		''' emptied outright by the copy silo's cache-expiry code.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ServiceItem_List"

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
		Optional ByVal ServiceContractID As Integer? = Nothing,
		Optional ByVal ServiceItemTypeID As Integer? = Nothing,
		Optional ByVal IsActive As Boolean = Nothing
) As CacheItem
			' IsActive defaults to False, which means no active filter: inactive rows are kept as
			' well.
			Dim item As New CacheItem(ServiceContractID, ServiceItemTypeID, IsActive)
			item.ProcName = "usp_GetServiceItem_List"
			item.RootName = "ServiceItem_List"
			item.RootDisplayName = "ServiceItem_List"

			Dim errorText As String = Nothing

			APSV.LastActivityDateTime = Date.Now
			Try

				' Takes each entry once and puts back only those not yet expired; looping over the
				' starting count keeps re-added entries from being visited again.
				For i As Integer = 1 To CacheItemList.Count
					Dim itemCache As CacheItem = Nothing
					If CacheItemList.TryTake(itemCache) AndAlso itemCache.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemCache)
				Next

				' Newest entries are tried first, so the most recently fetched matching result
				' wins.
				For Each itemCache As CacheItem In (From CachedItem As CacheItem In CacheItemList
				                                    Order By CachedItem.ExpiryDateTime Descending)

					' A truncated result cannot be narrowed reliably, so it is reused only for
					' exactly the same three arguments.
					If itemCache.IsMaxRows Then
						If GeneralHelpers.ExactMatch(itemCache.ServiceContractID, ServiceContractID) AndAlso
						GeneralHelpers.ExactMatch(itemCache.ServiceItemTypeID, ServiceItemTypeID) AndAlso
						GeneralHelpers.ExactMatch(itemCache.IsActive, IsActive) Then

							item = itemCache
							Exit For
						End If
					Else
						' A complete result can serve a narrower request, since one cached with no
						' type or with IsActive False holds the wider row set that ApplyLinq then
						' narrows; for example, a cache for contract 7 with no type serves a
						' request for contract 7, type 3.
						If GeneralHelpers.ExactMatch(itemCache.ServiceContractID, ServiceContractID) AndAlso
						If(itemCache.ServiceItemTypeID Is Nothing, True, GeneralHelpers.ExactMatch(itemCache.ServiceItemTypeID, ServiceItemTypeID)) AndAlso
						If(Not itemCache.IsActive, True, itemCache.IsActive = IsActive) Then

							item = itemCache
							Exit For
						End If
					End If

				Next

				' No cached match leaves the new item without data, so it is loaded from the
				' database.
				If item.MasterData Is Nothing Then
					' The current tick count serves as this entry's cache ID.
					item.CacheItemID = Date.Now.Ticks
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceItem_List)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceItem_List)
					item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceItem_List)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim table As New DataTable
					Dim mark As Long = Date.Now.Ticks

					'set up item parameters.
					item.Parameters = item.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
						    .Connection = conn.Conn,
						    .CommandType = CommandType.StoredProcedure,
						    .CommandTimeout = item.QueryTimeout,
						    .CommandText = item.ProcName
						    }

						' SQLParameters builds a new list on each read, so these parameter objects
						' are separate from the ones stored in item.Parameters.
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)
						adapter.SelectCommand = cmd

						' Load mode suspends index upkeep and constraint checks until EndLoadData.
						table.BeginLoadData()

						'get the data.
						adapter.Fill(table)

						table.EndLoadData()

						'is it a MaxResult DataTable?
						If table.Rows.Count > item.MaxRows Then
							' For example, with MaxRows 500 and 620 rows fetched, the item is
							' flagged and keeps only the first 500.
							item.IsMaxRows = True
							table = table.AsEnumerable.Take(CInt(item.MaxRows)).CopyToDataTable
						End If

						item.MasterData = table
						' Only loads that reach this point enter the cache; a failed load is
						' returned below without being cached.
						CacheItemList.Add(item)

						item.Finalise(errorText, mark, Nothing, Nothing, Nothing, False)

					Catch ex As SqlException
						item.Finalise(errorText, mark, Nothing, Nothing, ex, False)
					Catch ex As Exception
						item.Finalise(errorText, mark, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' A failed load returns unfiltered, carrying the outcome recorded by Finalise.
					If Not item.Success Then Return item
				End If

				If item.IsMaxRows Then
					' Raised for cached and freshly truncated results alike.
					APSV.HandleDALIsMaxRows?.Invoke(item)
				End If

				Return item.ApplyLinq(
				  ServiceItemTypeID,
				  IsActive)

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

End Namespace

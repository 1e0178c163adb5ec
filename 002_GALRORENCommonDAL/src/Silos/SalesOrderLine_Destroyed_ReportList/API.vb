' Returns the destroyed-line report for one sales order, serving it from an in-memory cache when
' it can. Get first drops expired entries from CacheItemList, then looks for a live entry with the
' same SalesOrderID. On a miss it runs the stored procedure, cuts the table to MaxRows and caches
' the result. The APSV hour-glass and max-rows delegates are called around this work and are
' skipped when unset.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_Destroyed_ReportList

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_Destroyed_ReportList"

		''' <summary>
		''' True only when exactly one cached item carries the id; no match or a repeated id both
		''' give False.
		''' </summary>
		Public Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

			Dim returnCacheItem As New CacheItem(SalesOrderID)
			returnCacheItem.ProcName = "usp_GetSalesOrderLine_Destroyed_ReportList"
			returnCacheItem.RootName = "SalesOrderLine_Destroyed_ReportList"
			returnCacheItem.RootDisplayName = "SalesOrderLine_Destroyed_ReportList"
			Dim oError As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				'*********************************************************************************************************
				'* Remove expired data
				'*********************************************************************************************************
				For i As Integer = 1 To CacheItemList.Count
					Dim itemToDelete As CacheItem = Nothing
					If CacheItemList.TryTake(itemToDelete) AndAlso itemToDelete.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToDelete)
				Next

				'**********************************************************************************************************
				'* Return datatable with most recent data if it exists in cache - check the max rows property of datatable to determine which
				'* item to take (in case there is more than one item for the same id)
				'**********************************************************************************************************
				For Each item In CacheItemList.OrderByDescending(Function(cachedItem) cachedItem.ExpiryDateTime)
					' Newest expiry comes first. Taken together, these two lines skip every item
					' whose SalesOrderID does not exactly match, whether or not it was truncated.
					If item.IsMaxRows AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
					If Not item.IsMaxRows AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
					returnCacheItem = item
					Exit For
				Next

				' No cached match was found, so the item created above is filled from the
				' database.
				If returnCacheItem.MasterData Is Nothing Then

					' The tick count gives the item an id that CacheExists can look up later.
					returnCacheItem.CacheItemID = DateTime.Now.Ticks
					returnCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Destroyed_ReportList)
					returnCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Destroyed_ReportList)
					returnCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_Destroyed_ReportList)

					Dim conn As New Framework.Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable

					Dim uspStarted As Long = DateTime.Now.Ticks
					returnCacheItem.Parameters = returnCacheItem.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = returnCacheItem.QueryTimeout,
							.CommandText = returnCacheItem.ProcName
						}
						cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						'**********************************************************************
						'* Apply MaxRows
						'**********************************************************************
						Dim rowCount As Integer = dt.Rows.Count
						' MaxRows is nullable: when it is Nothing the comparison is not True and
						' no rows are cut. With 1,200 rows and a MaxRows of 1,000, the first 1,000
						' rows are kept and IsMaxRows is set.
						If rowCount > returnCacheItem.MaxRows Then
							returnCacheItem.IsMaxRows = True
							dt = dt.AsEnumerable().Take(returnCacheItem.MaxRows.Value).CopyToDataTable
						End If
						returnCacheItem.MasterData = dt

						' Only a successful fill reaches this line, so failed fetches are never
						' cached.
						CacheItemList.Add(returnCacheItem)
						returnCacheItem.Finalise(oError, uspStarted)

					Catch ex As SqlException
						returnCacheItem.Finalise(oError, uspStarted, Nothing, Nothing, ex)
					Catch ex As Exception
						returnCacheItem.Finalise(oError, uspStarted, Nothing, ex)
					Finally
						conn?.CloseConn

						conn.Dispose
						da.Dispose
					End Try

					' A failed fetch returns at once, without calling the max-rows handler; the
					' outer Finally still hides the hour glass.
					If Not returnCacheItem.Success Then
						Return returnCacheItem
					End If

				End If

				' Truncated items served from the cache also raise the handler, not only fresh
				' fetches.
				If returnCacheItem.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(returnCacheItem)
				End If

				Return returnCacheItem

			Finally
				' Runs on every exit, including cache hits, where the hour glass was never shown.
				APSV.HideDALHourGlass?.Invoke
			End Try

		End Function

	End Class

End Namespace

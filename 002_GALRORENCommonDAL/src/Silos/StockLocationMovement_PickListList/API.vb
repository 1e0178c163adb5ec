' Returns pick-list movement rows from usp_GetStockLocationMovement_PickListList and caches each
' result per API instance, keyed on PickListID. Get first removes expired items, then reuses the
' latest-expiring cached item with a matching PickListID. Only on a miss does it connect with the
' stored credentials, fill a DataTable, trim it to the row limit and cache it. Timeout, expiry and
' row limit come from APSV.DataLayer, and APSV callbacks show and hide a busy indicator and report
' truncated results.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocationMovement_PickListList
Public Class API

#Region " Private Fields "

	Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocationMovement_PickListList"
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has this ID; IDs are DateTime.Now ticks, so
			' two items made in the same tick would give False.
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

	Public Overloads Function [Get](Optional PickListID As Integer? = Nothing) As StockLocationMovement_PickListList.CacheItem

		Dim cachedItem As New StockLocationMovement_PickListList.CacheItem(PickListID)
		cachedItem.ProcName = "usp_GetStockLocationMovement_PickListList"
		cachedItem.RootName = "StockLocationMovement_PickListList"
		cachedItem.RootDisplayName = "StockLocationMovement_PickListList"
		Dim action As String = Nothing
		APSV.LastActivityDateTime = DateTime.Now
		Try
			' clean expired cache
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' Count is read once when the For starts, and the default BlockingCollection queue
				' takes from the front and adds to the back, so each starting item is taken once
				' and only unexpired ones return.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
			Next
			' The newest expiry comes first, so the most recently loaded match wins; both branches
			' below apply the same PickListID test.
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)


				' check cache only stores max rows
				If item.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
						Continue For
					End If
					cachedItem = item
					Exit For
				End If

				If Not GeneralHelpers.ExactMatch(item.PickListID, PickListID) Then
					Continue For
				End If
				cachedItem = item
				Exit For
			Next

			' if cached item not previously found then get from the db
			If cachedItem.MasterData Is Nothing Then

				' Items this method caches always have MasterData set, so only a miss reaches
				' here.
				cachedItem.CacheItemID = DateTime.Now.Ticks
				cachedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocationMovement_PickListList)
				cachedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocationMovement_PickListList)
				cachedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocationMovement_PickListList)

				Dim dbConn As New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				Dim now As Long = DateTime.Now.Ticks
				cachedItem.Parameters = cachedItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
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
					' Example: with MaxRows 500, a 620-row result sets IsMaxRows and keeps the
					' first 500 rows, while exactly 500 rows are kept whole.
					If rowCount > cachedItem.MaxRows Then
						cachedItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
					End If

					cachedItem.MasterData = dt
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
				' A failed load returns uncached and skips the max-rows callback; the outer
				' Finally still hides the indicator.
				If Not cachedItem.Success Then
					Return cachedItem
				End If

			End If

			If cachedItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(cachedItem)
			End If

			Return cachedItem
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

#End Region

End Class
End Namespace

' Wraps two stored procedures for pick list items: Get reads rows through a cache of CacheItem
' objects held in a thread-safe collection, and Save writes one item and then expires related
' caches. Get prunes expired entries, looks for a live match and queries the database only on a
' miss, storing the new result before finalising it. Both methods stamp the last activity time and
' invoke the hourglass show and hide callbacks, with the hide in an outer Finally.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.PickListItem
Public Class API
	''' <summary>
	''' Connection details reused by every OpenConn call in both methods.
	''' </summary>
	Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

	''' <summary>
	''' Shared by all Get calls on this instance; BlockingCollection allows concurrent TryTake and
	''' Add while pruning.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "PickListItem"

	''' <summary>
	''' True only when exactly one cached item has this ID, so two items sharing an ID give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	'= GetPickListItem ======================================================================
	Public Function [Get](Optional PickListItemID As Integer? = Nothing) As CacheItem
		' Starts as an empty result; it is replaced by a cached item on a hit, otherwise filled
		' from the database.
		Dim item As New CacheItem(PickListItemID)
		With item
			.ProcName = "usp_GetPickListItem"
			.RootName = "PickListItem"
			.RootDisplayName = "PickListItem"
		End With
		Dim currentUser As String = Nothing

		GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try

			' The count is read once, so each item present at the start is taken and only re-added
			' if its expiry is still in the future, dropping stale entries.
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next

			' Newest expiry first, so when several live items match, the most recently cached one
			' is returned.
			For Each cachedItem As CacheItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
				If cachedItem.IsMaxRows Then
					If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.PickListItemID, PickListItemID) Then
						item = cachedItem
						Exit For
					End If
				Else
					If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.PickListItemID, PickListItemID) Then
						item = cachedItem
						Exit For
					End If
				End If
			Next

			' No MasterData means no cache hit, so the procedure is run.
			If item.MasterData Is Nothing Then
				' Ticks of the current time serve as a unique cache ID for the new entry.
				item.CacheItemID = Date.Now.Ticks
				item.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetPickListItem)
				item.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetPickListItem)
				item.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetPickListItem)
				Dim connection As New GALROREN.Common.DAL.Framework.Connection
				Dim sqlAdaptor As New SqlClient.SqlDataAdapter
				Dim tableRet As New DataTable
				Dim dtStart As Long = Date.Now.Ticks
				item.Parameters = item.SQLParameters
				Try
					GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

					If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)

					Dim cmd As New SqlClient.SqlCommand() With {
						.Connection = connection.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = item.QueryTimeout,
						.CommandText = item.ProcName}

					cmd.Parameters.AddRange(item.SQLParameters.ToArray)

					sqlAdaptor.SelectCommand = cmd

					tableRet.BeginLoadData()
					sqlAdaptor.Fill(tableRet)
					tableRet.EndLoadData()

					Dim rowCount As Integer = tableRet.Rows.Count
					' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
					' first 500 rows are kept.
					If (item.MaxRows.HasValue AndAlso rowCount > item.MaxRows) Then
						item.IsMaxRows = True
						tableRet = tableRet.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable()
					End If
					item.MasterData = tableRet
					' The item is cached before Finalise, so a later failure there does not remove
					' it from the cache.
					CacheItemList.Add(item)

					item.Finalise(currentUser, dtStart)

				Catch ex As SqlClient.SqlException
					item.Finalise(currentUser, dtStart, , , ex)
				Catch ex As Exception
					item.Finalise(currentUser, dtStart, , ex)
				Finally
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
					sqlAdaptor.Dispose()
				End Try

				' A failed query returns straight away, skipping the max-rows handler.
				If item.Success = False Then
					Return item
				End If
			End If

			' Applies to cached hits as well as fresh queries, so the handler runs each time a
			' truncated result is returned.
			If item.IsMaxRows Then
				GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)
			End If

			Return item

		Finally
			' Runs on every path, including cache hits where no show call was made.
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	'= SavePickListItem =====================================================================
	Public Function Save(PickListID As Integer?, PickListItemID As Integer?, ItemStockLocationName As String) As Framework.ProcResult
		Dim returns As New List(Of SqlClient.SqlParameter)
		Dim currentUser As String = Nothing

		GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try
			returns.Add(Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID))
			' InputOutput so the procedure can return the ID, which matters when saving a new item
			' with no ID.
			returns.Add(Helpers.ParameterHelper.CreateParameter("PickListItemID", SqlDbType.Int, ParameterDirection.InputOutput, PickListItemID))
			returns.Add(Helpers.ParameterHelper.CreateParameter("ItemStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ItemStockLocationName))

			Dim ret As New GALROREN.Common.DAL.Framework.ProcResult() With
				{
					.ProcName = "usp_SavePickListItem",
					.RootName = "PickListItem",
					.Parameters = returns,
					.ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE
				}

			GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Dim connection As New GALROREN.Common.DAL.Framework.Connection()
			Dim dtStart As Long = Date.Now.Ticks

			Try
				If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)

				Dim cmd As New SqlClient.SqlCommand() With {
					.Connection = connection.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SavePickListItem),
					.CommandText = ret.ProcName}

				cmd.Parameters.AddRange(returns.ToArray)
				cmd.ExecuteNonQuery()

				' The lookup needs the parameter to be named with the @ prefix; a missing ID is
				' raised as an error and reported through Finalise.
				If cmd.Parameters("@PickListItemID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for PickListItemID")
				Else
					' The returned value is a boxed Integer, which unboxes to Integer? directly.
					ret.ReturnValue = DirectCast(cmd.Parameters("@PickListItemID").Value, Integer?)
				End If

				If GALROREN.Common.Helpers.APSV.IsWeb = False Then
					GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20442)
				End If

				ret.Finalise(currentUser, dtStart)

			Catch ex As SqlClient.SqlException
				ret.Finalise(currentUser, dtStart, , , ex)
			Catch ex As Exception
				ret.Finalise(currentUser, dtStart, , ex)
			Finally
				' In Finally, so related caches are expired even when the save fails.
				CacheExpiry.ExpireSaveRelatedCache()
				If connection IsNot Nothing Then connection.CloseConn()
				connection.Dispose()
			End Try

			Return ret

		Finally
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace

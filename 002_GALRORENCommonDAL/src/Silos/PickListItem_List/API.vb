' Returns pick list items filtered by optional pick list and item status, from an in-memory cache
' of earlier results where possible and otherwise from a stored procedure. Get removes expired
' entries and looks for a reusable cached result. On a miss it fetches rows, caps them at the
' configured MaxRows and adds the new item to CacheItemList. The chosen item, cached or new, is
' returned through ApplyLinq with the requested status. A failed fetch is returned as it is, for
' the caller to check Success.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.PickListItem_List
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "PickListItem_List"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
		Public Sub New(ByVal appDBCredentials As AppDBCredentials)				'  The class constructor.
			With Me
				Me._appDbCredentials = appDBCredentials
			End With
		End Sub
#Region "Methods - Instance"
		Public Function [Get](Optional ByVal PickListID As Integer? = Nothing, Optional ByVal PickListItemStatusID As Integer? = Nothing) As CacheItem
			Dim lCacheItem As New CacheItem(PickListID, PickListItemStatusID) With {
			  .ProcName = "usp_GetPickListItem_List",
			  .RootName = "PickListItem_List",
			  .RootDisplayName = "PickListItem_List"
			}
			Dim lStart As Long
			Dim lMsg As String = Nothing
			APSV.LastActivityDateTime = Date.Now
			Try
				'************** Process cache expiry checks and operations.
				For i As Integer = 1 To CacheItemList.Count
					Dim lItem As CacheItem = Nothing
					If CacheItemList.TryTake(lItem) AndAlso lItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(lItem)
				Next
				'************** Attempt to retrieve the required cache item and if found then cache still exists. 
				For Each lItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' A row-capped item is reused only when both keys match the request exactly,
					' since its data may be incomplete.
					If lItem.IsMaxRows Then
						'If IsMaxRows Then ONLY return items where the ExactMatch to Criteria
						If GeneralHelpers.ExactMatch(lItem.PickListID, PickListID) = False OrElse GeneralHelpers.ExactMatch(lItem.PickListItemStatusID, PickListItemStatusID) = False Then
							Continue For
						Else
							lCacheItem = lItem
							Exit For
						End If
					Else
						' A complete item for the same pick list is reused when it was fetched
						' with no status, whatever status is now asked for, or when its status
						' matches exactly.
						If GeneralHelpers.ExactMatch(lItem.PickListID, PickListID) Then
							If lItem.PickListItemStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(lItem.PickListItemStatusID, PickListItemStatusID) Then
								lCacheItem = lItem
								Exit For
							End If
						End If
					End If
				Next
				'************** If the cache item does not exist then retrieve the item from the database
				If lCacheItem.MasterData Is Nothing Then
#Region " Set Cache Item ID And Get QueryTimeout, CacheExpiryMins and MaxRows from Config "
					' Fetch time ticks become the CacheItemID; the timeout, expiry minutes and row
					' cap come from config entries for this procedure.
					lCacheItem.CacheItemID = Date.Now.Ticks
					lCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickListItem_List)
					lCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickListItem_List)
					lCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickListItem_List)
#End Region
					Dim lDBConn As New Framework.Connection()
					Dim lDBCmd As Microsoft.Data.SqlClient.SqlCommand
					Dim lDataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
					Dim lDataTable As New DataTable
					lStart = Date.Now.Ticks
#Region " Add Parameters "
					'pattern exists to handle unknown required parameters in case one is added.	
					lCacheItem.Parameters = lCacheItem.SQLParameters
#End Region
					Try
						APSV.ShowDALHourGlass?.Invoke()					'Execute Stored Procedure
						If Not lDBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(lDBConn.ConnectionError)
						Else
							lDBCmd = New Microsoft.Data.SqlClient.SqlCommand() With {
							  .Connection = lDBConn.Conn,
							  .CommandType = CommandType.StoredProcedure,
							  .CommandTimeout = lCacheItem.QueryTimeout,
							  .CommandText = lCacheItem.ProcName
							}
							lDBCmd.Parameters.AddRange(lCacheItem.SQLParameters.ToArray)

							lDataAdapter.SelectCommand = lDBCmd
							lDataTable.BeginLoadData()
							lDataAdapter.Fill(lDataTable)
							lDataTable.EndLoadData()
							'
							Dim lRowsFetched As Integer = lDataTable.Rows.Count
							' Example: MaxRows 200 with 250 rows returned sets IsMaxRows and keeps
							' the first 200 rows. A MaxRows of Nothing makes the comparison
							' Nothing, so nothing is trimmed.
							If lRowsFetched > lCacheItem.MaxRows Then
								lCacheItem.IsMaxRows = True
								' MaxRows has been reached so trim the collection to the value of MaxRows
								lDataTable = lDataTable.AsEnumerable.Take(lCacheItem.MaxRows.Value).CopyToDataTable
							End If
							lCacheItem.MasterData = lDataTable
							' Only reached after a successful fill, so failed fetches never enter
							' the cache.
							CacheItemList.Add(lCacheItem)
							lCacheItem.Finalise(lMsg, lStart)
						End If
					Catch oException As Microsoft.Data.SqlClient.SqlException
						lCacheItem.Finalise(lMsg, lStart, sqlException:=oException)
					Catch ex As Exception
						lCacheItem.Finalise(lMsg, lStart, exception:=ex)
					Finally
						If lDBConn IsNot Nothing Then lDBConn.CloseConn()
						lDBConn.Dispose()
						lDataAdapter.Dispose()
					End Try
					' On failure the item goes back without ApplyLinq or the max-rows handler.
					If lCacheItem.Success = False Then Return lCacheItem
				End If
				If lCacheItem.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(lCacheItem)
				End If
				' Cached and new items alike pass through ApplyLinq with the caller's status, so a
				' reused item fetched without a status still receives the requested status here.
				Return lCacheItem.ApplyLinq(PickListItemStatusID)
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region
	End Class
End Namespace

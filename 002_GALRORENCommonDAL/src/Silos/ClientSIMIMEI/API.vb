' Reads and deletes ClientSIMIMEI rows through stored procedures, keeping the results of reads in
' a shared in-memory cache of CacheItem objects. Get first drops expired entries, then looks for a
' cached entry whose filters cover the request. It queries usp_GetClientSIMIMEI only when nothing
' matches. It then returns a filtered copy built by CacheItem.ApplyLinq, so the cached table
' itself is never altered. Delete runs usp_DeleteClientSIMIMEI and then empties this cache through
' CacheExpiry, so later reads go back to the database. Both public methods stamp
' APSV.LastActivityDateTime and invoke the hide-hourglass callback on every exit.
Imports System.Collections.Concurrent
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.ServiceAdapters
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants.Enums

Namespace Silos.ClientSIMIMEI
Public Class API
	' Specialised class for storing data in a Collection
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Shared cache of fetched results; the CacheExpiry classes of both this silo and the commit
	''' silo clear it through APSV.DataLayer.ClientSIMIMEI.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientSIMIMEI"

	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one cached entry carries the id; ids are DateTime.Now.Ticks
			' values taken when a fetch starts.
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	''' <summary>
	''' Omitted IsUsed and IsUnused arrive as False. On a failed query the fetch item itself is
	''' returned unfiltered; otherwise the caller gets a new filtered copy of a cached or freshly
	''' fetched entry.
	''' </summary>
	Public Function [Get](Optional ByVal UsedFromDate As DateTime? = Nothing, Optional ByVal UsedToDate As DateTime? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal IsUsed As Boolean = Nothing, Optional ByVal IsUnused As Boolean = Nothing, Optional ByVal DBSearchText As String = Nothing) As CacheItem
		Dim cacheItem As New CacheItem(UsedFromDate, UsedToDate, ClientID, IsUsed, IsUnused, DBSearchText)
		' Setup Call Info
		cacheItem.ProcName = "usp_GetClientSIMIMEI"
		cacheItem.RootName = "ClientSIMIMEI"
		cacheItem.RootDisplayName = "ClientSIMIMEI"
		Dim errorMsg As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try
			' Each pass takes one item and puts it back only if it has not expired.
			' BlockingCollection is backed by a queue by default, so Count passes visit every item
			' once and leave only live entries.
			For i As Integer = 1 To CacheItemList.Count
				' Out with the old
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next
			' Entries expiring latest are tried first, so the most recent matching fetch wins.
			For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
				' Is the request for All Rows ? in which case any Child data sets can also be used
				If item.IsMaxRows Then
					' An entry marked IsMaxRows holds only MaxRows rows, so it can serve a request
					' only when every filter matches exactly.
					If Not item.UsedFromDate.ExactMatch(UsedFromDate) Then
						Continue For
					End If
					If Not item.UsedToDate.ExactMatch(UsedToDate) Then
						Continue For
					End If
					If Not item.ClientID.ExactMatch(ClientID) Then
						Continue For
					End If
					If Not item.IsUsed.ExactMatch(IsUsed) Then
						Continue For
					End If
					If Not item.IsUnused.ExactMatch(IsUnused) Then
						Continue For
					End If
					If Not item.DBSearchText.ExactMatch(DBSearchText) Then
						Continue For
					End If
					cacheItem = item
					' As we are working with a possibly Linq'ed item, then work not on the cacheitem but a clone
					Exit For
				Else
					' An untrimmed entry can serve narrower requests. Dates and client must match
					' exactly, and the search text is compared with VB string equality. An entry
					' fetched with a flag set to False covers either requested value, but one
					' fetched with True covers only True. Example: an entry with IsUsed False
					' answers a request with IsUsed True, and ApplyLinq then narrows the rows.
					If item.UsedFromDate.ExactMatch(UsedFromDate) AndAlso item.UsedToDate.ExactMatch(UsedToDate) AndAlso item.ClientID.ExactMatch(ClientID) Then
						If Not item.IsUsed OrElse item.IsUsed = IsUsed Then
							If Not item.IsUnused OrElse item.IsUnused = IsUnused Then
							If item.DBSearchText = DBSearchText Then
								cacheItem = item
								Exit For
								' As we are working with a possibly Linq'ed item, then work not on the cacheitem but a clone
							End If
							End If
						End If
					End If
				End If
			Next
			' MasterData is still Nothing only when no cached entry matched, because entries enter
			' the cache only after their MasterData is set.
			If cacheItem.MasterData Is Nothing Then
				' The tick count at fetch time becomes the id that CacheExists looks up.
				cacheItem.CacheItemID = DateTime.Now.Ticks
				cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientSIMIMEI)
				cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientSIMIMEI)
				cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientSIMIMEI)

				Dim conn = New Connection()
				Dim da = New SqlDataAdapter()
				Dim dt = New DataTable()
				Dim timeOfCall As Long = System.DateTime.Now.Ticks

				cacheItem.Parameters = cacheItem.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					Dim cmd As New SqlCommand With {
						.Connection = conn.conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cacheItem.QueryTimeout,
						.CommandText = cacheItem.ProcName
					}
					cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					' Get Actual Rows Count
					Dim actualRowsCount As Integer = dt.Rows.Count

					' If MaxRows is Nothing, the comparison yields Nothing and the table is kept
					' whole. Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes
					' True and a 500-row table is kept.
					If actualRowsCount > cacheItem.MaxRows Then
						' yes, the get ALL rows has MORE rows to return than the Query returns. We can then get all rows from the child Cache Data objects
						cacheItem.IsMaxRows = True
						' Retrieve only MaxRows rows
						dt = dt.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
					End If
					cacheItem.MasterData = dt
					' This line is reached only after the fill succeeded, so failed fetches never
					' enter the cache.
					CacheItemList.Add(cacheItem)
					cacheItem.Finalise(errorMsg, timeOfCall, Nothing, Nothing, Nothing, False)
				Catch ex As Microsoft.Data.SqlClient.SqlException
					cacheItem.Finalise(errorMsg, timeOfCall, Nothing, Nothing, ex, False)
				Catch ex As Exception
					cacheItem.Finalise(errorMsg, timeOfCall, Nothing, ex, Nothing, False)
				Finally
					conn?.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				' A failed fetch is returned as it is, skipping the max-rows callback and the
				' filtering.
				If Not cacheItem.Success Then
					Return cacheItem
				End If
			End If

			' The callback receives the shared cached entry, not the filtered copy returned below.
			If cacheItem.IsMaxRows Then
				' Return The Maximum Rows
				APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
			End If

			' Apply Linq Filtering to clone of original cacheItem
			Return cacheItem.ApplyLinq(IsUsed, IsUnused)

		Finally
			' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function


	''' <summary>
	''' Returns a ProcResult finalised with any SQL or general exception instead of throwing it.
	''' </summary>
	Public Function Delete(ClientSIMIMEIID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
		Dim sqlParameters As New List(Of SqlParameter)
		Dim errorMsg As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now

		Try

			sqlParameters.Add(parameterHelper.CreateParameter("ClientSIMIMEIID", SqlDbType.Int, ParameterDirection.Input, ClientSIMIMEIID))
			Dim procResult As New ProcResult With {
					.ProcName = "usp_DeleteClientSIMIMEI",
					.RootName = "ClientSIMIMEI",
					.Parameters = sqlParameters,
					.ProcType = ProcType.DELETE
					}
			APSV.ShowDALHourGlass?.Invoke()
			Dim conn = New Connection()
			Dim timeOfCall As Long = System.DateTime.Now.Ticks

			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If

				Dim cmd As New SqlCommand With {
					.Connection = conn.conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientSIMIMEI),
					.CommandText = procResult.ProcName
				}

				cmd.Parameters.AddRange(sqlParameters.ToArray())
				cmd.ExecuteNonQuery()
				procResult.Finalise(errorMsg, timeOfCall, Nothing, Nothing, Nothing, False)
			Catch ex As Microsoft.Data.SqlClient.SqlException
				procResult.Finalise(errorMsg, timeOfCall, Nothing, Nothing, ex, False)
			Catch ex As Exception
				procResult.Finalise(errorMsg, timeOfCall, Nothing, ex, Nothing, False)
			Finally
				' Placed in Finally, so the ClientSIMIMEI cache is emptied whether or not the
				' delete succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return procResult

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function


End Class
End Namespace

Option Strict On
Option Explicit On
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Permissions
''' <summary>
''' Each instance keeps its own cache, so entries are shared only by callers using the same API
''' object.
''' </summary>
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Permissions"

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached entry has this id; no match or a duplicate id both
			' give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional UserRoleID As Integer? = Nothing) As CacheItem
		' The new entry carries the requested UserRoleID, which becomes the procedure parameter if
		' nothing cached can serve the call.
		Dim cacheEntry As New CacheItem(UserRoleID) : cacheEntry.ProcName = "usp_Permissions_GetPermissions" : cacheEntry.RootName = "Permissions" : cacheEntry.RootDisplayName = "Permissions"
		Dim userName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		' Expired entries are dropped before the search so they are never reused, then candidates
		' are tried latest expiry first. An entry loaded with no UserRoleID holds every role and
		' serves any request, since ApplyLinq filters it afterwards.
		Try
			'first clear expired items from the cache
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			'now find out if there is a item in the cache
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

				'if the cacheItem is for the maximum number of rows that can be returned
				If item.IsMaxRows = True Then

					'if the "userRoleID" argument is  specified then both the master data and the argument must match to use the cache item,
					'so if no match
					If ExactMatch(item.UserRoleID, UserRoleID) = False Then
						'loop around and check for another cache item that is an exact match					
						Continue For
					End If

					'we found an exact match so setup the cache item and break out of the loop
					cacheEntry = item : Exit For
				End If

				'if the cacheItem is an argument based one
				If item.UserRoleID Is Nothing OrElse ExactMatch(item.UserRoleID, UserRoleID) Then
					'if the cache item was cached using no argument or an exact argument match then it is the table we are looking for so
					'setup the cache item and break out of the loop
					cacheEntry = item : Exit For
				End If

			Next

			'if the data is not in the cache then cache it now
			If cacheEntry.MasterData Is Nothing Then

				' Ticks give the new entry the id that CacheExists looks up.
				cacheEntry.CacheItemID = Date.Now.Ticks

				'get the timeout for this query from the config file
				cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)

				'get the cache expiry mins for this query from the config file
				cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)

				'get the max number of rows that will be cached for this query from the config file
				cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissions)

				'create the Connection object
				Dim Conn As New Connection
				'create the Command object
				Dim Cmd As SqlClient.SqlCommand
				'create the Adapter object
				Dim SqlDA As New SqlClient.SqlDataAdapter
				'create the datatable object
				Dim SqlDT As New DataTable
				'create a unique identifier for this call
				Dim logID As Long = Date.Now.Ticks

				'set the parameters
				cacheEntry.Parameters = cacheEntry.SQLParameters

				Try

					' Shown inside the Try but hidden in the outer Finally on every path,
					' including cache hits where it was never shown.
					APSV.ShowDALHourGlass?.Invoke()

					'open the connection using the Helper
					If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(Conn.ConnectionError)

					'create the command object and setup
					Cmd = New SqlClient.SqlCommand
					Cmd.Connection = Conn.Conn
					Cmd.CommandType = CommandType.StoredProcedure
					Cmd.CommandTimeout = cacheEntry.QueryTimeout
					Cmd.CommandText = cacheEntry.ProcName

					'add the parameters
					Cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

					'attach the command to the dataadapter
					SqlDA.SelectCommand = Cmd

					'fill up the datatable using the dataadapter
					SqlDT.BeginLoadData() : SqlDA.Fill(SqlDT) : SqlDT.EndLoadData()

					'if maxrows are set for this particular call and we hit the max rows then set the IsMaxRows flag to stop previous callers using
					'this cacheitem
					Dim rowCount As Integer = SqlDT.Rows.Count
					' MaxRows is nullable; when Nothing the comparison is not True and nothing is
					' cut. With MaxRows 500, 501 rows set IsMaxRows and keep the first 500, while
					' exactly 500 rows do not.
					If rowCount > cacheEntry.MaxRows Then
						cacheEntry.IsMaxRows = True
						SqlDT = SqlDT.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
					End If

					' A set MasterData is what marks an entry as loaded in the search above, so it
					' is assigned only after the row cap.
					cacheEntry.MasterData = SqlDT

					'add the master dataset to the cache to save the hit on the database next time
					CacheItemList.Add(cacheEntry)

					'finalise
					cacheEntry.Finalise(userName, logID, Nothing, Nothing, Nothing, False)
				Catch sqlExp As SqlClient.SqlException
					' Any failure skips CacheItemList.Add, so failed loads are never cached and
					' the next call goes to the database again.
					cacheEntry.Finalise(userName, logID, Nothing, Nothing, sqlExp, False)
				Catch ex As Exception
					cacheEntry.Finalise(userName, logID, Nothing, ex, Nothing, False)
				Finally
					If Conn IsNot Nothing Then Conn.CloseConn()
					Conn.Dispose() : SqlDA.Dispose()
				End Try

				'exit this func as an error is stored in the cache item
				If cacheEntry.Success = False Then Return cacheEntry
			End If

			'if we busted the limit then give the developers a chance to deal with this
			If cacheEntry.IsMaxRows = True Then APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)

			' Callers always get a new item with its own table, never the cached MasterData.
			Return cacheEntry.ApplyLinq(UserRoleID)

		Finally
			'hide the hour glass (assuming this is a win app with forms).
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace

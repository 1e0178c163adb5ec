Option Strict On
Option Explicit On
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Permissions_Web
''' <summary>
''' Same caching as Permissions.API, keyed on DBUserID and UserRoleID; each instance keeps its own
''' cache.
''' </summary>
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Permissions_Web"

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional DBUserID As Integer? = Nothing, Optional UserRoleID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
		Dim cacheEntry As New CacheItem(DBUserID, UserRoleID) : cacheEntry.ProcName = "usp_Permissions_GetPermissions_Web" : cacheEntry.RootName = "Permissions_Web" : cacheEntry.RootDisplayName = "Permissions_Web"
		Dim userName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		' In a web app a call without WebUID is finalised with the last flag True and returned
		' uncached; the Finally still hides the hourglass.
		Try
			'if this is a web app and we do not have the mandatory arguments then finalise and exit
			If APSV.IsWeb = True AndAlso WebUID Is Nothing Then cacheEntry.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) : Return cacheEntry

			'check if mandatory WebUID exists and get UserName (if not arg based only)
			If WebUID IsNot Nothing Then
				' The user lookup runs before any cache work, and its failure returns this entry
				' carrying that lookup's error message.
				Dim dbUserDALCacheItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID) : If dbUserDALCacheItem.Success = False Then cacheEntry.Finalise(userName, Nothing, dbUserDALCacheItem.ExtendedErrorMessage, Nothing, Nothing, False) : Return cacheEntry
				' userName is passed only to Finalise; a successful lookup is expected to return
				' at least one row.
				userName = dbUserDALCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

			'first clear expired items from the cache
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			'now find out if there is a item in the cache
			For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

				'if the cacheItem is for the maximum number of rows that can be returned
				If item.IsMaxRows = True Then

					'if the "dbuserID" or "userroleID" arguments are  specified then both the master data and the argument must match to use 
					'the cache item, so if no match
					If ExactMatch(item.DBUserID, DBUserID) = False OrElse ExactMatch(item.UserRoleID, UserRoleID) = False Then

						'loop around and check for another cache item that is an exact match					
						Continue For
					End If

					'we found an exact match so setup the cache item and break out of the loop
					cacheEntry = item : Exit For
				End If

				'if the cacheItem is an argument based one
				If ExactMatch(item.DBUserID, DBUserID) Then
					' DBUserID must match exactly because ApplyLinq never filters on it; an entry
					' with no UserRoleID holds every role for that user and serves any role.
					If item.UserRoleID Is Nothing OrElse ExactMatch(item.UserRoleID, UserRoleID) Then

						'if the cache item was cached using no argument or an exact argument match then it is the table we are looking for so
						'setup the cache item and break out of the loop
						cacheEntry = item : Exit For
					End If
				End If

			Next

			'if the data is not in the cache then cache it now
			If cacheEntry.MasterData Is Nothing Then

				cacheEntry.CacheItemID = Date.Now.Ticks

				'get the timeout for this query from the config file
				cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)

				'get the cache expiry mins for this query from the config file
				cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)

				'get the max number of rows that will be cached for this query from the config file
				cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissions_Web)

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

					' Hidden in the outer Finally on every path, including cache hits and early
					' returns.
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
					' With MaxRows 500, 501 rows set IsMaxRows and keep the first 500; a MaxRows
					' of Nothing cuts nothing.
					If rowCount > cacheEntry.MaxRows Then
						cacheEntry.IsMaxRows = True
						SqlDT = SqlDT.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
					End If

					' Setting MasterData marks the entry as loaded for the search above, so the
					' cap is applied first.
					cacheEntry.MasterData = SqlDT

					'add the master dataset to the cache to save the hit on the database next time
					CacheItemList.Add(cacheEntry)

					'finalise
					cacheEntry.Finalise(userName, logID, Nothing, Nothing, Nothing, False)
				Catch sqlExp As SqlClient.SqlException
					' Failures skip CacheItemList.Add, so the next call retries the database.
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

			' Only UserRoleID is filtered here, and the returned copy never shares the cached
			' table.
			Return cacheEntry.ApplyLinq(UserRoleID)

		Finally
			'hide the hour glass (assuming this is a win app with forms).
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace

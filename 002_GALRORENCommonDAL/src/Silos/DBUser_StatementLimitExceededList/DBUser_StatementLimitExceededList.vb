' Gives cached access to the rows of usp_GetDBUser_StatementLimitExceededList, whose columns are
' named in Fields. API.Get drops expired entries from the shared collection and reuses the entry
' with the latest expiry if one remains. Otherwise it runs the procedure, trims the rows to the
' configured limit, stores the entry and returns it. Query timeout, expiry minutes and row limit
' all come from the data layer under one fixed identifier. CacheItem supplies the procedure
' parameters, of which there are none.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBUser_StatementLimitExceededList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Shared by every Get call on this instance; items are taken out and put back during each
	''' expiry sweep.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "DBUser_StatementLimitExceededList"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has this ID; no match or duplicates both give
			' False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get]() As CacheItem

		Dim result As CacheItem
		Dim cacheEntry As New CacheItem With {
			.ProcName = "usp_GetDBUser_StatementLimitExceededList",
			.RootName = "DBUser_StatementLimitExceededList",
			.RootDisplayName = "DBUser_StatementLimitExceededList"
		}

		Dim connName As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try

			' Clear expired cache items
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			' Get the maximum tick count cache item for the root
			For Each item In CacheItemList.OrderByDescending(Function(ByVal ci As CacheItem) ci.ExpiryDateTime)
				cacheEntry = item
				Exit For
			Next

			' If we don't have a cache item try to cache the data
			If cacheEntry.MasterData Is Nothing Then
				' The tick value doubles as the item ID checked by CacheExists.
				cacheEntry.CacheItemID = Date.Now.Ticks
				cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(22251)
				cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(22251)
				cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(22251)
				Dim connection As New Connection
				Dim command As SqlClient.SqlCommand
				Dim adapter As New SqlClient.SqlDataAdapter
				Dim table As New DataTable
				Dim startTimeTicks As Long = Date.Now.Ticks

				cacheEntry.Parameters = cacheEntry.SQLParameters

				Try

					APSV.ShowDALHourGlass?.Invoke()

					If Not connection.OpenConn(_appDbCredentials.Server,
												_appDbCredentials.Database,
												_appDbCredentials.UserName,
												_appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

					command = New SqlClient.SqlCommand With {.Connection = connection.Conn,
															 .CommandType = CommandType.StoredProcedure,
															 .CommandTimeout = cacheEntry.QueryTimeout,
															 .CommandText = cacheEntry.ProcName}

					command.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
					adapter.SelectCommand = command
					table.BeginLoadData()
					adapter.Fill(table)
					table.EndLoadData()

					'MaxRows Handling
					Dim rows As Integer = table.Rows.Count

					' Example: with MaxRows 500 and 650 rows returned, IsMaxRows is set and only
					' the first 500 rows are kept.
					If rows > cacheEntry.MaxRows Then
						cacheEntry.IsMaxRows = True
						table = table.AsEnumerable().Take(cacheEntry.MaxRows).CopyToDataTable()
					End If

					cacheEntry.MasterData = table

					CacheItemList.Add(cacheEntry)

					cacheEntry.Finalise(connName, startTimeTicks, Nothing, Nothing, Nothing, False)
				Catch sqlexp As SqlClient.SqlException
					cacheEntry.Finalise(connName, startTimeTicks, Nothing, Nothing, sqlexp, False)
				Catch exp As Exception
					cacheEntry.Finalise(connName, startTimeTicks, Nothing, exp, Nothing, False)
				Finally
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
					adapter.Dispose()
				End Try

				' A failed load is returned at once and skips the max-rows handler.
				If Not cacheEntry.Success Then
					result = cacheEntry
					Return result
				End If

			End If

			If cacheEntry.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
			End If

			result = cacheEntry

		Finally
			' Runs on every exit, including the early failure return, so the hourglass shown
			' during a load is hidden.
			APSV.HideDALHourGlass?.Invoke()
		End Try

		Return result
	End Function

End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get

			Dim params As New List(Of SqlClient.SqlParameter)

			Return params

		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get

			Dim params As New List(Of SqlClient.SqlParameter)

			params.AddRange(SQLParameters)

			Return params

		End Get
	End Property

End Class

Public Module Fields


	Public DISPLAYNAME As String = "DISPLAYNAME"


	Public EMAILADDRESS As String = "EMAILADDRESS"

End Module
End Namespace

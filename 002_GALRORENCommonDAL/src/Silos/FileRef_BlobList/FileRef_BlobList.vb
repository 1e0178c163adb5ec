' Provides cached reads of usp_GetFileRef_BlobList, returning rows with the blob name and file
' reference ID columns listed in Fields. Each API.Get call sweeps expired items out of the shared
' collection and returns the item with the furthest expiry if any is left. Only when none is left
' does it query the database, cap the rows at the configured maximum and add the new item. The
' timeout, expiry and row cap are looked up by one fixed identifier, and the procedure takes no
' parameters.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.FileRef_BlobList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Holds every loaded result for this instance; it is drained and refilled during each expiry
	''' sweep.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "FileRef_BlobList"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' Only a single match counts; zero or several items with the same ID return False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get]() As CacheItem

		Dim result As CacheItem
		Dim cacheEntry As New CacheItem With {
			.ProcName = "usp_GetFileRef_BlobList",
			.RootName = "FileRef_BlobList",
			.RootDisplayName = "FileRef_BlobList"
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
				' This tick count becomes the ID that CacheExists looks up.
				cacheEntry.CacheItemID = Date.Now.Ticks
				cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(18394)
				cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(18394)
				cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(18394)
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

					' Example: with MaxRows 100 and 130 rows returned, the first 100 rows are
					' copied into a new table and IsMaxRows is flagged.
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

				' On failure the entry is handed back directly, without calling the max-rows
				' handler.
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
			' Executes on both the normal and the early return, so the hourglass is hidden either
			' way.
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

	''' <summary>
	''' Copies SQLParameters into a new list, which stays empty because SQLParameters adds nothing.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get

			Dim params As New List(Of SqlClient.SqlParameter)

			params.AddRange(SQLParameters)

			Return params

		End Get
	End Property

End Class

Public Module Fields


	Public BLOBNAME As String = "BLOBNAME"


	Public FILEREFID As String = "FILEREFID"

End Module
End Namespace

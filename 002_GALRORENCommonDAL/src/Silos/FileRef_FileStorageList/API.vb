' Serves the result of the usp_GetFileRef_FileStorageList stored procedure as a cached DataTable
' wrapped in a CacheItem. Get first purges expired entries from this instance's
' BlockingCollection, then reuses the entry with the latest expiry. Only when none remains does it
' open a connection with the constructor's credentials, fill a table, trim it to the configured
' row limit and add it to the collection. Timeout, expiry minutes and row limit come from
' APSV.DataLayer, and the hourglass and max-rows callbacks on APSV are raised around the work.
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Linq.Dynamic.Core
 Imports System.Collections.Concurrent


Namespace Silos.FileRef_FileStorageList
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' The cache collection
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		''' <summary>
		''' The cache name
		''' </summary>
		Friend Property CacheName As String = "FileRef_FileStorageList"

		''' <summary>
		''' Checks if an item exists in cache for the specified id.
		''' </summary>
		Public Default ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry carries this id; ids are creation tick counts,
				' so zero or duplicate matches both give False.
				Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' Gets a data table.
		''' </summary>
		Public Function [Get]() As CacheItem
			Dim cacheItem As New CacheItem With {
					.ProcName = "usp_GetFileRef_FileStorageList",
					.RootName = "FileRef_FileStorageList",
					.RootDisplayName = "FileRef_FileStorageList"
				}

			Dim connectionError As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now

			Try
				'Remove any expired items from the cache
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					' TryTake removes one entry and Add puts it back only if it has not expired,
					' so Count passes cycle once through every entry present at the start.
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				'See if we can serve one from the cache.
				For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
					cacheItem = item
					Exit For
				Next

				'No item in the cache, go create one
				If cacheItem.MasterData Is Nothing Then
					' Reaching here means no cached entry was chosen; the creation tick count
					' becomes the id that CacheExists matches.
					cacheItem.CacheItemID = DateTime.Now.Ticks

					'Get some needed info from the cache
					cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFileRef_FileStorageList)
					cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFileRef_FileStorageList)
					cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFileRef_FileStorageList)

					Dim Conn As New Connection
					Dim cmd As SqlCommand
					Dim ad As New SqlDataAdapter
					Dim dt As New DataTable
					Dim startTimeTicks As Long = DateTime.Now.Ticks
					cacheItem.Parameters = cacheItem.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(Conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = Conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = cacheItem.QueryTimeout,
							.CommandText = cacheItem.ProcName
						}

						cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
						ad.SelectCommand = cmd

						dt.BeginLoadData()
						ad.Fill(dt)
						dt.EndLoadData()

						' Example: with MaxRows 500 and 650 returned rows, IsMaxRows is set and
						' only the first 500 rows are kept.
						If dt.Rows.Count > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							dt = dt.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
						End If

						cacheItem.MasterData = dt
						CacheItemList.Add(cacheItem)

						' The item is already in the cache collection before Finalise records the
						' outcome.
						cacheItem.Finalise(connectionError, startTimeTicks, Nothing, Nothing, Nothing, False)
					Catch ex As SqlException
						cacheItem.Finalise(connectionError, startTimeTicks, Nothing, Nothing, ex, False)
					Catch ex As Exception
						cacheItem.Finalise(connectionError, startTimeTicks, Nothing, ex, Nothing, False)
					Finally
						If Conn IsNot Nothing Then
							Conn.CloseConn()
						End If

						Conn.Dispose()
						ad.Dispose()
					End Try

					'Error getting data
					If Not cacheItem.Success Then
						Return cacheItem
					End If
				End If

				If cacheItem.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				Return cacheItem
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class
End Namespace

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItem_List

	''' <summary>
	''' Cache of contract item lists keyed by ServiceContractID and the two active flags. The flags
	''' can also be applied to cached rows on the client.
	''' </summary>
	Public Class API

		' Cache Store
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ServiceContractItem_List"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' True only when exactly one cached entry has this ID. Filtered results from ApplyLinq
		''' keep their source entry's ID.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' A False flag means no filter on that column. Every return path hides the busy indicator.
		''' </summary>
		Public Function [Get](Optional ServiceContractID As Integer? = Nothing,
			Optional IsActive As Boolean = False,
			Optional IsNotActive As Boolean = False) As CacheItem

			' Instantiate a New CacheItem
			Dim cacheItemToLoad As CacheItem = New CacheItem(ServiceContractID, IsActive, IsNotActive)
			cacheItemToLoad.ProcName = "usp_GetServiceContractItem_List"
			cacheItemToLoad.RootName = "ServiceContractItem_List"
			cacheItemToLoad.RootDisplayName = "ServiceContractItem_List"

			Dim errMessage As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try
				' Purge expired cache

				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

					' A capped entry may be missing rows, so client filtering cannot stand in for
					' the server filter. All three values must match.
					If item.IsMaxRows Then

						' Is MaxRows. If it fits the criteria, use it
						If ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso
						   ExactMatch(item.IsActive, IsActive) AndAlso
						   ExactMatch(item.IsNotActive, IsNotActive) Then
							cacheItemToLoad = item
							Exit For
						Else
							Continue For
						End If

					Else

						' Not MaxRows, so if there's a filter that hasn't been set, check if the current setting will return extra data which can be filtered off later. 
						' If so, use cache item. There may be server only filters that can't be applied in the client
						If ExactMatch(item.ServiceContractID, ServiceContractID) Then
							' An entry with a flag False holds every row for that column, so it
							' can serve either value; ApplyLinq filters afterwards. Example:
							' cached (5, False, False) serves a request for (5, True, False), but
							' cached (5, True, False) cannot serve (5, False, False).
							If Not item.IsActive OrElse (item.IsActive = IsActive) Then
								If Not item.IsNotActive OrElse (item.IsNotActive = IsNotActive) Then
									cacheItemToLoad = item
									Exit For
								End If
							End If
						End If

					End If

				Next


				' Is the data already cached ?
				If cacheItemToLoad.MasterData Is Nothing Then

					' Item not cached, so load to cache

					' Query Timeout
					cacheItemToLoad.CacheItemID = DateTime.Now.Ticks()
					' Timeout, expiry and row cap come from data layer settings keyed by this
					' number, and they are read again on every load.
					cacheItemToLoad.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractItem_List)
					cacheItemToLoad.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractItem_List)
					cacheItemToLoad.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractItem_List)

					' Open a database connection
					Dim dbConnection As Framework.Connection = New Connection
					Dim dbDataAdapter As SqlDataAdapter = New SqlDataAdapter
					Dim dbDataTable As DataTable = New DataTable
					Dim dbCommand As SqlCommand

					' It's slow, so start the timer
					Dim timerStartTicks As Long = DateTime.Now.Ticks

					cacheItemToLoad.Parameters = cacheItemToLoad.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							' Throwing here sends a failed open through Finalise below, so the
							' caller gets an unsuccessful item.
							Throw New Exception(dbConnection.ConnectionError)
						Else
							dbCommand = New SqlCommand() With {
								.Connection = dbConnection.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = cacheItemToLoad.QueryTimeout,
								.CommandText = cacheItemToLoad.ProcName
							}
							dbCommand.Parameters.AddRange(cacheItemToLoad.SQLParameters.ToArray())
							dbDataAdapter.SelectCommand = dbCommand
							dbDataTable.BeginLoadData()
							dbDataAdapter.Fill(dbDataTable)
							dbDataTable.EndLoadData()
							Dim normRowLimit As Integer = dbDataTable.Rows.Count

							' Keeps the first MaxRows rows and flags the item. Example: with
							' MaxRows 500 and 740 rows, 500 rows are kept and IsMaxRows is True.
							If normRowLimit > cacheItemToLoad.MaxRows Then
								cacheItemToLoad.IsMaxRows = True
								dbDataTable = dbDataTable.AsEnumerable.Take(cacheItemToLoad.MaxRows).CopyToDataTable
							End If

							cacheItemToLoad.MasterData = dbDataTable

							' Only a fully filled table reaches the cache. Failed loads are never
							' added.
							CacheItemList.Add(cacheItemToLoad)


							cacheItemToLoad.Finalise(errMessage, timerStartTicks)

						End If

					Catch sqlEx As SqlException

						cacheItemToLoad.Finalise(errMessage, timerStartTicks, sqlException:=sqlEx)

					Catch ex As Exception

						cacheItemToLoad.Finalise(errMessage, timerStartTicks, exception:=ex)

					Finally

						' Runs after both success and failure, so the connection is closed either
						' way.
						If dbConnection IsNot Nothing Then dbConnection.CloseConn()
						dbConnection.Dispose()
						dbDataAdapter.Dispose()

					End Try

					' There's no point carrying on if there's no data (and don't cache errors)
					If Not cacheItemToLoad.Success Then Return cacheItemToLoad

				End If

				' OK. We have some data to send back. Now tag on LINQ filters to up the chance of a usefull cache hit next time
				If cacheItemToLoad.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItemToLoad)
				' ApplyLinq builds a new item with the requested flags. The cached entry keeps its
				' own flags and rows for later hits.
				Return cacheItemToLoad.ApplyLinq(IsActive, IsNotActive)

			Finally

				APSV.HideDALHourGlass?.Invoke()

			End Try


		End Function


	End Class

End Namespace

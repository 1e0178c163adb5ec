' Serves valid-import service contract rows from usp_GetServiceContractItem_ValidImport through an
' in-memory cache held in CacheItemList. Get first drops expired items, then reuses the
' newest-expiring cached item whose ServiceContractID passes ExactMatch. Only when the chosen item
' has no MasterData does it open a connection, run the procedure, cap the rows at MaxRows and add
' the item to the cache. APSV supplies the timeout, expiry and row cap per procedure plus the
' hourglass and max-rows callbacks, and the credentials given to the constructor open every
' connection.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ServiceContractItem_ValidImport

	Public Class API

		' Cache Store
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ServiceContractItem_ValidImport"

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' True only when exactly one cached item carries this ID; IDs are the DateTime.Now tick
		''' count taken when an item was loaded.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		Public Function [Get](Optional ServiceContractID As Integer? = Nothing) As CacheItem

			' Instantiate a New CacheItem
			Dim cacheItemToLoad As CacheItem = New CacheItem(ServiceContractID)
			cacheItemToLoad.ProcName = "usp_GetServiceContractItem_ValidImport"
			cacheItemToLoad.RootName = "ServiceContractItem_ValidImport"
			cacheItemToLoad.RootDisplayName = "ServiceContractItem_ValidImport"

			Dim errMessage As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try
				' Purge expired cache

				For i As Integer = 1 To CacheItemList.Count
					' Count is read once, so each item present at the start is taken once;
					' unexpired items go back to the end of the default queue and expired ones are
					' not put back.
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				' Newest expiry first, so the freshest match wins; both branches below apply the
				' same ExactMatch test on ServiceContractID.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

					If item.IsMaxRows Then

						' Is MaxRows. If it fits the criteria, use it
						If ExactMatch(item.ServiceContractID, ServiceContractID) Then
							cacheItemToLoad = item
							Exit For
						Else
							Continue For
						End If

					Else

						' Not MaxRows, so exact match
						If ExactMatch(item.ServiceContractID, ServiceContractID) Then
							cacheItemToLoad = item
							Exit For
						End If

					End If

				Next


				' Is the data already cached ?
				If cacheItemToLoad.MasterData Is Nothing Then

					' Item not cached, so load to cache

					' Query Timeout
					cacheItemToLoad.CacheItemID = DateTime.Now.Ticks()
					' These settings are looked up for this procedure on every cache miss, so
					' changed values apply to the next load.
					cacheItemToLoad.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractItem_ValidImport)
					cacheItemToLoad.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractItem_ValidImport)
					cacheItemToLoad.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractItem_ValidImport)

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

						' OpenConn reports failure by returning False; its ConnectionError text is
						' thrown so the general Catch hands it to Finalise.
						If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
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

							' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes
							' True and only the first 500 rows are kept.
							If normRowLimit > cacheItemToLoad.MaxRows Then
								cacheItemToLoad.IsMaxRows = True
								dbDataTable = dbDataTable.AsEnumerable.Take(cacheItemToLoad.MaxRows).CopyToDataTable
							End If

							cacheItemToLoad.MasterData = dbDataTable

							' Once cached with MasterData set, this item is what later calls with
							' the same ServiceContractID pick up instead of querying.
							CacheItemList.Add(cacheItemToLoad)


							cacheItemToLoad.Finalise(errMessage, timerStartTicks)

						End If

					Catch sqlEx As SqlException

						cacheItemToLoad.Finalise(errMessage, timerStartTicks, sqlException:=sqlEx)

					Catch ex As Exception

						cacheItemToLoad.Finalise(errMessage, timerStartTicks, exception:=ex)

					Finally

						' Runs whether the fill succeeded or threw, so the connection and adapter
						' are released on every load.
						If dbConnection IsNot Nothing Then dbConnection.CloseConn()
						dbConnection.Dispose()
						dbDataAdapter.Dispose()

					End Try

					' There's no point carrying on if there's no data (and don't cache errors)
					If Not cacheItemToLoad.Success Then Return cacheItemToLoad

				End If

				' OK. We have some data to send back. Now tag on LINQ filters to up the chance of a usefull cache hit next time
				If cacheItemToLoad.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItemToLoad)
				' Returns the cached instance itself, so its MasterData is the same table the
				' cache holds.
				Return cacheItemToLoad

			Finally

				' Runs on every exit, cache hits and the early failure return included.
				APSV.HideDALHourGlass?.Invoke()

			End Try


		End Function


	End Class

End Namespace

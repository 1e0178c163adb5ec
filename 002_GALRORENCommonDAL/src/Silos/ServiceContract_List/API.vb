Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceContract_List
	''' <summary>
	''' Fetches the service contract list through a stored procedure, keeps each fetched result in
	''' CacheItemList, and returns a copy filtered in memory.
	''' </summary>
	Public Class API

#Region "Fields"
		Dim _appDbCredentials As DAL.Framework.AppDBCredentials
#End Region

		Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region "Properties"
		''' <summary>
		''' Lives only as long as this API instance. Expired entries are purged at the start of each
		''' Get.
		''' </summary>
		Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ServiceContract_List"

		''' <summary>
		''' True only when exactly one entry has this ID. No match or a duplicate ID both give
		''' False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region "Methods"
		''' <summary>
		''' IsActive and IsDefault default to False, which means no filter on that column rather
		''' than inactive or non-default rows. On success the caller gets a filtered copy, never the
		''' cached item.
		''' </summary>
		Public Function [Get](Optional ByVal AssetTypeID As System.Int32? = Nothing, Optional ByVal ClientID As System.Int32? = Nothing, Optional ByVal IsActive As System.Boolean = Nothing, Optional ByVal ServiceTypeID As System.Int32? = Nothing, Optional ByVal IsDefault As System.Boolean = Nothing, Optional ByVal DBSearchText As System.String = Nothing) As CacheItem
			'Create empty cache item to work with
			Dim resultItem As CacheItem = New CacheItem(AssetTypeID, ClientID, IsActive, ServiceTypeID, IsDefault, DBSearchText)

			'Populate various generic properties
			resultItem.ProcName = "usp_GetServiceContract_List"
			resultItem.RootName = "ServiceContract_List"
			resultItem.RootDisplayName = "ServiceContract_List"

			Dim ExceptionText As String = Nothing
			' Updated on every call, including calls answered from the cache.
			Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				'Purge expired cache entries
				For i As Integer = 1 To CacheItemList.Count
					Dim expiredItem As CacheItem = Nothing
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
				Next

				'Try find an item in the cache to **start with**
				For Each candidateCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					'If the candiate cache item is an IsMaxRows entry then it can only be used if it is exactly the same as what is being requested
					If candidateCacheItem.IsMaxRows Then
						' A capped entry holds only the first MaxRows rows, so filtering it
						' further could miss rows. It can only answer the identical request.
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.AssetTypeID, AssetTypeID) Then Continue For
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.ClientID, ClientID) Then Continue For
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.IsActive, IsActive) Then Continue For
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.ServiceTypeID, ServiceTypeID) Then Continue For
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.IsDefault, IsDefault) Then Continue For
						If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.DBSearchText, DBSearchText) Then Continue For
						resultItem = candidateCacheItem
						Exit For
					End If

					'First up, check if the candidiate cache item has a compatible asset type, if it doesn't then it can't be used
					If candidateCacheItem.AssetTypeID.HasValue AndAlso Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.AssetTypeID, AssetTypeID) Then Continue For
					' An entry fetched without a ClientID holds every client and can serve any
					' ClientID by filtering later. For example, a cached Nothing serves a request
					' for 5, but a cached 5 serves only 5.
					If candidateCacheItem.ClientID.HasValue AndAlso Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.ClientID, ClientID) Then Continue For
					' A cached False means unfiltered, so it serves both True and False. A cached
					' True serves only True.
					If candidateCacheItem.IsActive AndAlso candidateCacheItem.IsActive <> IsActive Then Continue For
					If candidateCacheItem.ServiceTypeID.HasValue AndAlso Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(candidateCacheItem.ServiceTypeID, ServiceTypeID) Then Continue For
					If candidateCacheItem.IsDefault AndAlso candidateCacheItem.IsDefault <> IsDefault Then Continue For
					' Search text is applied by the database and never by the in-memory filter, so
					' it must match exactly. VB string equality treats Nothing and "" as equal.
					If candidateCacheItem.DBSearchText = DBSearchText Then
						resultItem = candidateCacheItem
						Exit For
					End If

				Next

				'If we reach here and there is no data then the search above was not successful, we need to get data from the DB.
				If resultItem.MasterData Is Nothing Then

					'Add basic properties
					resultItem.CacheItemID = Date.Now.Ticks
					' Timeout, expiry and row cap are read fresh on every database fetch.
					resultItem.QueryTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContract_List)
					resultItem.CacheExpiryMins = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContract_List)
					resultItem.MaxRows = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContract_List)

					Dim datalayerConn As DAL.Framework.Connection = New DAL.Framework.Connection
					Dim com As SqlCommand
					Dim adp As SqlDataAdapter = New SqlDataAdapter
					Dim returnedDataTable As DataTable = New DataTable
					Dim connectID As Long = Date.Now.Ticks
					resultItem.Parameters = resultItem.SQLParameters

					Try
						Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

						' Throwing here routes a failed open through the general catch, so
						' Finalise still records the failure.
						If Not datalayerConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(datalayerConn.ConnectionError)

						com = New SqlCommand With {.Connection = datalayerConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}
						' SQLParameters builds new parameter objects on every read, so these are
						' separate from the list stored in Parameters. A SqlParameter can belong
						' to only one command.
						com.Parameters.AddRange(resultItem.SQLParameters.ToArray)
						adp.SelectCommand = com

						returnedDataTable.BeginLoadData()
						adp.Fill(returnedDataTable)
						returnedDataTable.EndLoadData()

						' Fill reads every row and the extra rows are then dropped. With MaxRows
						' 500, 501 rows keep 500 and set IsMaxRows, while exactly 500 rows leave
						' it unset.
						If returnedDataTable.Rows.Count > resultItem.MaxRows Then
							resultItem.IsMaxRows = True
							' CopyToDataTable throws on an empty sequence, so a MaxRows of 0 with
							' any rows lands in the general catch.
							returnedDataTable = returnedDataTable.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
						End If

						resultItem.MasterData = returnedDataTable
						' Only a completed fill is cached. Failures never enter the list.
						CacheItemList.Add(resultItem)
						resultItem.Finalise(ExceptionText, connectID, Nothing, Nothing, Nothing, False)

					Catch SQLExcep As SqlException
						resultItem.Finalise(ExceptionText, connectID, Nothing, Nothing, SQLExcep, False)
					Catch Excep As Exception
						resultItem.Finalise(ExceptionText, connectID, Nothing, Excep, Nothing, False)
					Finally
						' Runs on every path, so the connection is closed and the adapter disposed
						' even after an exception.
						datalayerConn?.CloseConn()
						datalayerConn.Dispose()
						adp.Dispose()
					End Try

					' A failed fetch is returned unfiltered so the caller sees its error state.
					If resultItem.Success = False Then Return resultItem

				End If

				'If the cache entry is an IsMaxRows entry, hand it to the IsMaxRows handler before the Linq filter is applied
				If resultItem.IsMaxRows Then
					' The handler receives the cached item itself, before the copy is made.
					Global.GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(resultItem)
				End If

				'Now we have a cache item, apply the Linq filter 
				Return resultItem.ApplyLinq(AssetTypeID, ClientID, IsActive, ServiceTypeID, IsDefault)

			Finally
				' Runs on every exit, including cache hits where the hourglass was never shown.
				Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function
#End Region

	End Class
End Namespace

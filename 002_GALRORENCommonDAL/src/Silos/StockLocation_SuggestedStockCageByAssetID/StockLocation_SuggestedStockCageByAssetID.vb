' Looks up the suggested stock cage for an asset by running a stored procedure and keeping the
' results in an in-memory cache. API.Get packs the three criteria into a CacheItem and resolves
' the web user if one is given. It then prunes expired entries and reuses the latest-expiring
' cached item whose criteria match. Only on a miss does it open a connection, fill a DataTable,
' trim it to the configured row cap and add the item to the cache. CacheItem supplies the
' SqlParameter list for both the command and its stored Parameters.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_SuggestedStockCageByAssetID

''' <summary>
''' Column-name constants, each holding its own member name as text, for reading values out of
''' result rows.
''' </summary>
Public Module Fields
	Public ASSETID As String = "ASSETID"
	Public HASCHECKINPHOTO As String = "HASCHECKINPHOTO"
	Public LAYERCOUNT As String = "LAYERCOUNT"
	Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
	Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
	Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
	Public ASSETMODELID As String = "ASSETMODELID"
End Module

''' <summary>
''' Carries one query's criteria, which Get compares when it looks for a reusable entry, alongside
''' the base class's results and cache bookkeeping.
''' </summary>
Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Properties "
	Public Property AssetID As Integer?
	Public Property HasCheckInPhoto As Boolean
	Public Property AssetModelID As Integer?
#End Region

#Region " Wiring up an SQL query to the Parameter list "
	''' <summary>
	''' Builds a new list on each read, calling CreateParameter again each time, so the list stored
	''' in Parameters and the one added to the command come from separate reads.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get

			Dim oList As New List(Of SqlParameter)
			oList.Add(Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, Me.AssetID))
			oList.Add(Helpers.ParameterHelper.CreateParameter("HasCheckInPhoto", SqlDbType.Bit, ParameterDirection.Input, Me.HasCheckInPhoto))
			oList.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID))
			Return oList

		End Get
	End Property
#End Region

#Region " Wiring up a LINQ query to the Parameter list "
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get

			Dim theParamList As New List(Of SqlParameter)

			Dim SqlParams As List(Of SqlParameter) = Me.SQLParameters
			theParamList.AddRange(SqlParams)

			Return theParamList

		End Get
	End Property
#End Region

#Region " Sub New "
	Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Sets only the criteria; Get fills in ProcName, timeout, row cap and cache ID later.
	''' </summary>
	Sub New( _
	 ByVal AssetID As Integer?, _
	 ByVal HasCheckInPhoto As Boolean, _
	 ByVal AssetModelID As Integer? _
	)

		Me.AssetID = AssetID
		Me.HasCheckInPhoto = HasCheckInPhoto
		Me.AssetModelID = AssetModelID

	End Sub
#End Region

End Class

Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " Cache Item List "
	''' <summary>
	''' Shared by every Get call on this instance; BlockingCollection allows concurrent takes and
	''' adds.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_SuggestedStockCageByAssetID"
	''' <summary>
	''' Default indexer that is true only when exactly one cached entry has this ID, so zero or
	''' duplicate matches both give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return ( _
			 (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1 _
			)
		End Get
	End Property
#End Region

#Region " New "
	Sub New(appDbCredentials As Framework.AppDBCredentials)

		_appDbCredentials = appDbCredentials

	End Sub

#End Region

#Region " Get Data API "
	''' <summary>
	''' An omitted HasCheckInPhoto is False, because Nothing for a Boolean is False. WebUID is not
	''' part of the cache key and only identifies the caller.
	''' </summary>
	Public Function [Get]( _
		Optional ByVal AssetID As Integer? = Nothing, _
		Optional ByVal HasCheckInPhoto As Boolean = Nothing, _
		Optional ByVal AssetModelID As Integer? = Nothing, _
		Optional ByVal WebUID As Integer? = Nothing _
	) As CacheItem

		Dim theCacheItem As New CacheItem(
		 AssetID, _
		 HasCheckInPhoto, _
		 AssetModelID _
		)
		theCacheItem.ProcName = "usp_GetStockLocation_SuggestedStockCageByAssetID"
		theCacheItem.RootName = "StockLocation_SuggestedStockCageByAssetID"
		theCacheItem.RootDisplayName = "StockLocation_SuggestedStockCageByAssetID"

		Dim CompositeUsername As String = Nothing

		Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try

			' On the web, a call without a user is finalised at once and touches neither the cache
			' nor the database.
			If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
				theCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return theCacheItem
			End If

			If WebUID.HasValue Then
				Dim theSecurityDAL = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity
				Dim securityCacheItem = theSecurityDAL.Get(WebUID)
				If Not securityCacheItem.Success Then
					theCacheItem.Finalise(CompositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
					Return theCacheItem
				End If
				' The user name comes from the first row of the security result and is passed to
				' every later Finalise.
				CompositeUsername = securityCacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

			'remove expired cacheItems (to clear out old data from memory)
			For i As Integer = 1 To CacheItemList.Count
				' Each pass takes one item and re-adds it only if it has not yet expired. With the
				' collection's default queue order, Count passes visit each item once, so 4 items
				' with 1 expired leave 3.
				Dim temp As CacheItem = Nothing
				If CacheItemList.TryTake(temp) AndAlso temp.ExpiryDateTime > Date.Now Then CacheItemList.Add(temp)
			Next

			'ensures we get the most recent item placed into cache
			For Each item In (From x In CacheItemList Order By x.ExpiryDateTime Descending)

				' The first match in descending expiry order wins. On a hit, theCacheItem becomes
				' the cached entry, and its MasterData skips the query below.
				If item.IsMaxRows Then

					'check if IsMaxRows to ensure criteria is greater of equal to
					If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.HasCheckInPhoto, HasCheckInPhoto) AndAlso _
					  Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
						theCacheItem = item
						Exit For
					End If

				Else

					'check if not(IsMaxRows) to ensure criteria is exact match
					If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso _
					 item.HasCheckInPhoto = HasCheckInPhoto AndAlso _
					  Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
						theCacheItem = item
						Exit For
					End If

				End If

			Next

			' A miss leaves MasterData empty, so the item gets a tick-based CacheItemID and its
			' timeout, expiry and row cap from the per-procedure settings.
			If theCacheItem.MasterData Is Nothing Then

				theCacheItem.CacheItemID = Date.Now.Ticks
				theCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageByAssetID)
				theCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageByAssetID)
				theCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageByAssetID)

				Dim theDatabase As New Framework.Connection
				Dim theCommand As SqlCommand
				Dim theAdapter As New SqlDataAdapter
				Dim theData As New DataTable
				Dim startDateTime As Long = Date.Now.Ticks

				theCacheItem.Parameters = theCacheItem.SQLParameters

				Try

					Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

					' A failed open is raised as a general Exception carrying ConnectionError, so
					' it lands in the second Catch rather than the SqlException one.
					If Not theDatabase.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(theDatabase.ConnectionError)
					End If

					theCommand = New SqlCommand With { _
					 .Connection = theDatabase.Conn, _
					 .CommandType = CommandType.StoredProcedure, _
					 .CommandTimeout = theCacheItem.QueryTimeout, _
					 .CommandText = theCacheItem.ProcName _
					}
					theCommand.Parameters.AddRange(theCacheItem.SQLParameters.ToArray)

					theAdapter.SelectCommand = theCommand
					theData.BeginLoadData()
					theAdapter.Fill(theData)
					theData.EndLoadData()

					'If maxrows has been specified and actual rows exceeds it, mark iscappedaccordingly
					If theData.Rows.Count > theCacheItem.MaxRows Then
						theCacheItem.IsMaxRows = True
						theData = (From row In theData.AsEnumerable Take CInt(theCacheItem.MaxRows)).CopyToDataTable
					End If

					theCacheItem.MasterData = theData

					' Only a fill that completes reaches this line, so failed queries are never
					' cached.
					CacheItemList.Add(theCacheItem)
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, Nothing, Nothing, False)

				Catch sex As SqlException
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, Nothing, sex, False)
				Catch ex As Exception
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, ex, Nothing, False)
				Finally
					theDatabase?.CloseConn()
					theDatabase.Dispose()
					theAdapter.Dispose()
				End Try

				If Not theCacheItem.Success Then
					Return theCacheItem
				End If

			End If

			' Fires for capped results whether they were just fetched or served from the cache.
			If theCacheItem.IsMaxRows Then
				Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(theCacheItem)
			End If

			Return theCacheItem

		Finally
			' Runs on every exit, including the early returns, even though ShowDALHourGlass is
			' raised only on the query path.
			Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function
#End Region

End Class

Public Class CacheExpiry

End Class

End Namespace

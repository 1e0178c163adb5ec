' Looks up the suggested stock cage for an item being checked in, using ten criteria such as
' model, client, location, sales order and return reason. A stored procedure supplies the results,
' which are held in an in-memory cache. API.Get builds a CacheItem from the criteria, resolves the
' web user when a WebUID is given, and drops expired entries. It then reuses the latest-expiring
' entry that matches on every criterion. Only on a miss does it query the database, cap the rows
' and add the result to the cache, and the same CacheItem carries criteria, data and outcome back
' to the caller.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_SuggestedStockCageCheckIn

Partial Public Class CacheItem
	Inherits Framework.CacheItem

#Region " Properties "
#End Region

#Region " Wiring up an SQL query to the Parameter list "
#End Region

#Region " Wiring up a LINQ query to the Parameter list "
#End Region

#Region " Sub New "

#End Region

End Class

''' <summary>
''' Each instance keeps its own credentials and its own cache for this procedure.
''' </summary>
Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


#Region " Cache Item List "
	''' <summary>
	''' Entries stay here until a later Get call finds them expired.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_SuggestedStockCageCheckIn"
	''' <summary>
	''' An ID must appear exactly once to report True; an ID present twice reports False.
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
	''' Only the ten criteria form the cache key; WebUID only identifies the caller. An omitted
	''' HasCheckInPhoto means False, since a Boolean cannot hold Nothing.
	''' </summary>
	Public Function [Get]( _
		Optional ByVal AssetMatchTypeID As Integer? = Nothing, _
		Optional ByVal AssetModelID As Integer? = Nothing, _
		Optional ByVal AssetTypeID As Integer? = Nothing, _
		Optional ByVal ConsignmentClientID As Integer? = Nothing, _
		Optional ByVal HasCheckInPhoto As Boolean = Nothing, _
		Optional ByVal LocationID As Integer? = Nothing, _
		Optional ByVal SalesOrderID As Integer? = Nothing, _
		Optional ByVal ServiceContractID As Integer? = Nothing, _
		Optional ByVal CompositeOwnerClientID As Integer? = Nothing, _
		Optional ByVal ReturnReasonID As Integer? = Nothing, _
		Optional ByVal WebUID As Integer? = Nothing _
	) As CacheItem

		' Arguments are passed by position, so their order must match the CacheItem constructor's
		' parameter order.
		Dim theCacheItem As New CacheItem(
		 AssetMatchTypeID, _
		 AssetModelID, _
		 AssetTypeID, _
		 ConsignmentClientID, _
		 HasCheckInPhoto, _
		 LocationID, _
		 SalesOrderID, _
		 ServiceContractID, _
		 CompositeOwnerClientID, _
		 ReturnReasonID _
		)
		theCacheItem.ProcName = "usp_GetStockLocation_SuggestedStockCageCheckIn"
		theCacheItem.RootName = "StockLocation_SuggestedStockCageCheckIn"
		theCacheItem.RootDisplayName = "StockLocation_SuggestedStockCageCheckIn"

		Dim CompositeUsername As String = Nothing

		' Updated on every call, including calls that are rejected just below.
		Common.Helpers.APSV.LastActivityDateTime = Date.Now

		Try

			' A web call with no user gets a finalised item back without any cache or database
			' access.
			If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
				theCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
				Return theCacheItem
			End If

			If WebUID.HasValue Then
				Dim theSecurityDAL = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity
				' If the user lookup fails, its extended error message goes into Finalise and the
				' query is skipped.
				Dim securityCacheItem = theSecurityDAL.Get(WebUID)
				If Not securityCacheItem.Success Then
					theCacheItem.Finalise(CompositeUsername, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
					Return theCacheItem
				End If
				CompositeUsername = securityCacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If

			'remove expired cacheItems (to clear out old data from memory)
			For i As Integer = 1 To CacheItemList.Count
				Dim temp As CacheItem = Nothing
				' Each of Count passes removes one entry and puts it back only while its
				' ExpiryDateTime is still ahead, so 5 entries with 2 expired leave 3.
				If CacheItemList.TryTake(temp) AndAlso temp.ExpiryDateTime > Date.Now Then CacheItemList.Add(temp)
			Next

			'ensures we get the most recent item placed into cache
			For Each item In (From x In CacheItemList Order By x.ExpiryDateTime Descending)

				' Both branches require all ten criteria to match. The first match in descending
				' expiry order is used, so a newer entry shadows older ones with the same key.
				If item.IsMaxRows Then

					'check if IsMaxRows to ensure criteria is greater of equal to
					If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetMatchTypeID, AssetMatchTypeID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso _
					  Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso _
					   Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso _
					    Common.Helpers.GeneralHelpers.ExactMatch(item.HasCheckInPhoto, HasCheckInPhoto) AndAlso _
					     Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso _
					      Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso _
					       Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso _
					        Common.Helpers.GeneralHelpers.ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) AndAlso _
					         Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then
						theCacheItem = item
						Exit For
					End If

				Else

					'check if not(IsMaxRows) to ensure criteria is exact match
					If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetMatchTypeID, AssetMatchTypeID) AndAlso _
					 Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso _
					  Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso _
					   Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso _
					    item.HasCheckInPhoto = HasCheckInPhoto AndAlso _
					     Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso _
					      Common.Helpers.GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso _
					       Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso _
					        Common.Helpers.GeneralHelpers.ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) AndAlso _
					         Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then
						theCacheItem = item
						Exit For
					End If

				End If

			Next

			' Cached hits already hold MasterData and go straight to the max-rows check; only
			' misses reach the database.
			If theCacheItem.MasterData Is Nothing Then

				' A tick count from the clock becomes the ID that CacheExists looks up.
				theCacheItem.CacheItemID = Date.Now.Ticks
				theCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageCheckIn)
				theCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageCheckIn)
				theCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_SuggestedStockCageCheckIn)

				Dim theDatabase As New Framework.Connection
				Dim theCommand As SqlCommand
				Dim theAdapter As New SqlDataAdapter
				Dim theData As New DataTable
				Dim startDateTime As Long = Date.Now.Ticks

				' The list stored on the item and the list given to the command come from two
				' separate reads of SQLParameters.
				theCacheItem.Parameters = theCacheItem.SQLParameters

				Try

					Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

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

					' Only a completed fill gets here, so errors are never cached.
					CacheItemList.Add(theCacheItem)
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, Nothing, Nothing, False)

				Catch sex As SqlException
					' SqlException and other errors go into different Finalise arguments.
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, Nothing, sex, False)
				Catch ex As Exception
					theCacheItem.Finalise(CompositeUsername, startDateTime, Nothing, ex, Nothing, False)
				Finally
					theDatabase?.CloseConn()
					theDatabase.Dispose()
					theAdapter.Dispose()
				End Try

				' Failed queries return before the max-rows handler.
				If Not theCacheItem.Success Then
					Return theCacheItem
				End If

			End If

			If theCacheItem.IsMaxRows Then
				Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(theCacheItem)
			End If

			Return theCacheItem

		Finally
			' Hides the hourglass on every exit path, including early returns where it was never
			' shown.
			Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function
#End Region

End Class

Public Class CacheExpiry

End Class

End Namespace

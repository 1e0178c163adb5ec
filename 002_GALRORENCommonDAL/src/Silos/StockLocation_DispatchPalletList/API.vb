Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_DispatchPalletList

''' <summary>
''' Loads the filtered dispatch pallet list through a stored procedure. Results are cached for each
''' filter combination.
''' </summary>
Public Class API
		
	#Region "Constructor"
	
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
                                      
	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	
	#End Region

	#Region "Cache"
	
	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "StockLocation_DispatchPalletList"
	Public Readonly Property CacheExists(id As Long) As Boolean	
		get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property
	
	#End Region		

	#Region "Get"
	
	''' <summary>
	''' Every filter is optional. A filter left as Nothing is sent to the procedure as given.
	''' </summary>
	Public Function [Get](Optional DispatchPalletStockLocationName As String = Nothing, Optional LocationID As Integer? = Nothing, Optional DispatchOrderID As Integer? = Nothing, Optional DispatchLoadID As Integer? = Nothing, Optional DispatchToClientID As Integer? = Nothing, Optional StockLocationStockLocationID As Integer? = Nothing, Optional FilterStockLocationStatusID As Integer? = Nothing) As CacheItem
	
		Dim ci As New CacheItem(DispatchPalletStockLocationName, LocationID, DispatchOrderID, DispatchLoadID, DispatchToClientID, StockLocationStockLocationID, FilterStockLocationStatusID)
		ci.ProcName	= "usp_GetStockLocation_DispatchPalletList"
		ci.RootName = "StockLocation_DispatchPalletList"
		ci.RootDisplayName = "StockLocation_DispatchPalletList"
		Dim username As String = Nothing
		
		APSV.LastActivityDateTime = DateTime.Now
		
		Try	
		
		' remove out of date cache items
		For i As Integer = 1 To CacheItemList.Count
			Dim item As CacheItem = Nothing
			If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
		Next
	
		' attempt to get latest matching cache item
		For Each item In (From x In CacheItemList Order By x.ExpiryDateTime Descending)
		
			' A capped item may be missing rows, so it is reused only when all seven filters match
			' exactly.
			If item.IsMaxRows Then
				If Not GeneralHelpers.ExactMatch(item.DispatchPalletStockLocationName, DispatchPalletStockLocationName) OrElse
					Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
					Not GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) OrElse
					Not GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID) OrElse
					Not GeneralHelpers.ExactMatch(item.DispatchToClientID, DispatchToClientID) OrElse
					Not GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) OrElse
					Not GeneralHelpers.ExactMatch(item.FilterStockLocationStatusID, FilterStockLocationStatusID) Then
					Continue For
				Else
					ci = item
					Exit For
				End If
			Else
				' An uncapped item whose filter is Nothing holds rows for every value of that
				' filter, so it can serve a narrower request. For example, an item cached with
				' LocationID Nothing can answer a request for LocationID 5.
				' FilterStockLocationStatusID must always match exactly.
				If (item.DispatchPalletStockLocationName Is Nothing OrElse
					GeneralHelpers.ExactMatch(item.DispatchPalletStockLocationName, DispatchPalletStockLocationName)) AndAlso
					(Not item.LocationID.HasValue OrElse
					GeneralHelpers.ExactMatch(item.LocationID, LocationID)) AndAlso
					(Not item.DispatchOrderID.HasValue OrElse
					GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID)) AndAlso
					(Not item.DispatchLoadID.HasValue OrElse
					GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID)) AndAlso
					(Not item.DispatchToClientID.HasValue OrElse
					GeneralHelpers.ExactMatch(item.DispatchToClientID, DispatchToClientID)) AndAlso
					(Not item.StockLocationStockLocationID.HasValue OrElse
					GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID)) AndAlso
					(GeneralHelpers.ExactMatch(item.FilterStockLocationStatusID, FilterStockLocationStatusID)) Then
					ci = item
					Exit For
				End If
			End If
	
		Next
	
		' if master data not populated, go get it
		If ci.MasterData Is Nothing Then
	
			' populate tracking properties
			ci.CacheItemID = DateTime.Now.Ticks
			' All three settings use one key, so they stay consistent for this procedure.
			ci.QueryTimeout	= APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletList)
			ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletList)
			ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletList)
	
			' populate temp variables
			Dim conn				As New Framework.Connection
			Dim sqlComm			As SqlClient.SqlCommand
			Dim da					As New SqlClient.SqlDataAdapter
			Dim dt					As New DataTable
	
			Dim startTicks = DateTime.Now.Ticks
	
			' populate parameters
			ci.Parameters = ci.SQLParameters
			
			Try	
	
			APSV.ShowDALHourGlass?.Invoke()
					
			' connect to the appropriate database
			If Not conn.OpenConn(	_appDbCredentials.Server, 
									_appDbCredentials.Database, 
									_appDbCredentials.UserName, 
									_appDbCredentials.Password) Then
				Throw New Exception(conn.ConnectionError)
			End If
				
			' create the database command object
			sqlComm = New SqlClient.SqlCommand With {	.Connection = conn.Conn,
																			.CommandType = CommandType.StoredProcedure,
																			.CommandTimeout = ci.QueryTimeout,
																			.CommandText = ci.ProcName}	
	
			' add the parameters to the query
			sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray)
					
			' set the adapter's command object
			da.SelectCommand = sqlComm
	
			' retrieve the data
			dt.BeginLoadData()
			da.Fill(dt)
			dt.EndLoadData()
	
			' apply max rows flag if required
			If dt.Rows.Count > ci.MaxRows Then
				ci.IsMaxRows = True
				' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
				' IsMaxRows is set.
				dt = (From row As DataRow In dt Take ci.MaxRows).CopyToDataTable()
			End If
	
			' store master data
			ci.MasterData = dt
	
			' add the item to the cache
			CacheItemList.Add(ci)
	
			' The item is already in the cache when it is finalised, so a later call can reuse it.
			ci.Finalise(username, startTicks)
	
		Catch sqlex As SqlClient.SqlException
		
			ci.Finalise(username, startTicks, , , sqlex)	
	
		Catch ex As Exception
		
			ci.Finalise(username, startTicks, , ex)
	
		Finally
	 		If conn IsNot Nothing Then conn.CloseConn()	
			conn.Dispose()
			da.Dispose()
		End Try
	
		' if any errors detected during cache item creation, then abort, don't return data
		If Not ci.Success Then Return ci
	
	End If
	
	' if the return dataset is capped, make a callback to the UI
	If ci.IsMaxRows Then APSV.HandleDalIsMaxRows?.Invoke(ci)
	
	' if we are here, then the cache item exists and it should be loaded into the response
	' and have the linq calc parameters applied so that the user receives exactly what they requested
	Return ci.ApplyLinq(DispatchPalletStockLocationName, LocationID, DispatchOrderID, DispatchLoadID, DispatchToClientID, StockLocationStockLocationID)
	
		Finally
			' Runs on every exit path, including failed fetches.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	
	End Function
	
	#End Region

End Class

End Namespace

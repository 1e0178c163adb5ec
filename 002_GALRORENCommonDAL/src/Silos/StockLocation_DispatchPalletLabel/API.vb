Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_DispatchPalletLabel

''' <summary>
''' Loads the label details for one stock location through a stored procedure, and keeps the results
''' in a cache held by this instance.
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
Friend Property CacheName As String = "StockLocation_DispatchPalletLabel"
Public Readonly Property CacheExists(id As Long) As Boolean	
	get
		' True only when exactly one cached item has this ID. If two items share the ID, it
		' returns false.
		Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
	End Get
End Property
	
#End Region		

#Region "Get"
	
''' <summary>
''' Web callers must pass WebUID. Every return path, including the early ones, goes through the
''' outer Finally.
''' </summary>
Public Function [Get](Optional StockLocationID As Integer? = Nothing, Optional WebUID As integer? = Nothing) As CacheItem

	Dim ci As New CacheItem(StockLocationID)
	ci.ProcName	= "usp_GetStockLocation_DispatchPalletLabel"
	ci.RootName = "StockLocation_DispatchPalletLabel"
	ci.RootDisplayName = "StockLocation_DispatchPalletLabel"
	Dim username As String = Nothing
	
	APSV.LastActivityDateTime = DateTime.Now
	
	Try	
	
		' A web call without a WebUID is finalised straight away and returned without querying the
		' database.
		If APSV.IsWeb AndAlso WebUID Is Nothing Then
			ci.Finalise(,,,,, True)
			Return ci
		End If
	
		If Not WebUID Is Nothing Then
			Dim CI_WEBUID = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
			If Not ci_WEBUID.Success Then
				ci.Finalise(username,,ci_WEBUID.ExtendedErrorMessage)
				Return ci
			End If
			' The composite user name from the first row of the lookup goes to each later Finalise
			' call.
			username = ci_WEBUID.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
		End If
	
		' remove out of date cache items
		For i As Integer = 1 To CacheItemList.Count
			Dim item As CacheItem = Nothing
			If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
		Next
	
		' attempt to get latest matching cache item
		For Each item In (From x In CacheItemList Order By x.ExpiryDateTime Descending)
		
			' Items are checked newest expiry first, so the first match wins. Both branches need
			' an exact StockLocationID match, so a capped item is reused too.
			If item.IsMaxRows Then
				If Not GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) Then
					Continue For
				Else
					ci = item
					Exit For
				End If
			Else
				If GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) Then
					ci = item
					Exit For
				End If
			End If
	
		Next
	
		' if master data not populated, go get it
		If ci.MasterData Is Nothing Then
	
			' populate tracking properties
			ci.CacheItemID = DateTime.Now.Ticks
			' Timeout, expiry and row cap all use the same key, so they stay consistent for this
			' procedure.
			ci.QueryTimeout	= APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletLabel)
			ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletLabel)
			ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletLabel)
	
			' populate temp variables
			Dim conn				As New Framework.Connection
			Dim sqlComm			As SqlClient.SqlCommand
			Dim da					As New SqlClient.SqlDataAdapter
			Dim dt					As New DataTable
	
			' Taken before connecting, so the time passed to Finalise covers the connection as
			' well as the fetch.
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
					' For example, with MaxRows 500 and 620 rows returned, only the first 500 are
					' kept and the item is flagged as capped.
					dt = (From row As DataRow In dt Take ci.MaxRows).CopyToDataTable()
				End If
	
				' store master data
				ci.MasterData = dt
	
				' add the item to the cache
				CacheItemList.Add(ci)
	
				ci.Finalise(username, startTicks)
	
			Catch sqlex As SqlClient.SqlException
	
				ci.Finalise(username, startTicks, , , sqlex)
	
			Catch ex As Exception
	
				ci.Finalise(username, startTicks, , ex)
	
			Finally
	 		 ' Runs whether the fetch succeeds or fails, so the connection and adapter are always
	 		 ' released.
	 		 If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
				da.Dispose()
			End Try
	
			' if any errors detected during cache item creation, then abort, don't return data
			If Not ci.Success Then Return ci
	
		End If
	
		' if the return dataset is capped, make a callback to the UI
		If ci.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ci)
	
		' return the cache item
		Return ci
	
	Finally
		' Runs on every exit, even the early web returns where the hourglass was never shown.
		APSV.HideDALHourGlass?.Invoke()
	End Try
	
End Function
	
#End Region

End Class

End Namespace

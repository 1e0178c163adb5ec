' Loads, caches and filters the per-client list of sales order lines with invalid service
' contracts from a stored procedure. API.Get first drops expired entries from its in-memory cache
' and then looks for a cached result that can serve the request. On a miss it runs the procedure,
' caps the rows and caches the result. Every result, cached or fresh, goes through
' CacheItem.ApplyLinq, so the caller gets a filtered copy and never the cached table itself.
' Fields supplies the column names the filter reads.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_InvalidServiceContractList
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As BlockingCollection(Of CacheItem)
	Friend Property CacheName As String

	''' <summary>
	''' True only when exactly one cached entry has this id, so two entries sharing an id also give
	''' False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		CacheItemList = New BlockingCollection(Of CacheItem)
		CacheName = "SalesOrderLine_InvalidServiceContractList"
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
		Dim requestItem As New CacheItem(ConsignmentClientID)
		requestItem.ProcName = "usp_GetSalesOrderLine_InvalidServiceContractList"
		requestItem.RootName = "SalesOrderLine_InvalidServiceContractList"
		requestItem.RootDisplayName = "SalesOrderLine_InvalidServiceContractList"
		Dim errorMessage As String = Nothing
		APSV.LastActivityDateTime = Now
		Try
			Dim expiredItem As CacheItem
			' The loop bound is read once, and the default BlockingCollection is a FIFO queue, so
			' each entry is taken once and only unexpired ones are put back at the end.
			For i As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Now Then CacheItemList.Add(expiredItem)
			Next

			' Entries that expire latest are checked first, so the freshest usable entry wins.
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A truncated entry lacks some rows, so it is reused only for the same client id.
				If cachedItem.IsMaxRows Then
					If GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
						requestItem = cachedItem
						Exit For
					End If
				ElseIf cachedItem.ConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
					requestItem = cachedItem
					Exit For
				End If
			Next

			' No cached entry matched, so requestItem is still the new instance and has no data.
			If requestItem.MasterData Is Nothing Then
				requestItem.CacheItemID = Now.Ticks
				requestItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidServiceContractList)
				requestItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidServiceContractList)
				requestItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_InvalidServiceContractList)
				Dim dbConnection As New Connection
				Dim command As SqlCommand
				Dim adapter As New SqlDataAdapter
				Dim table As New DataTable
				Dim id As Long = Now.Ticks
				requestItem.Parameters = requestItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dbConnection.ConnectionError)
					End If
					command = New SqlCommand With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = requestItem.QueryTimeout, .CommandText = requestItem.ProcName}
					' SQLParameters builds new SqlParameter objects on each read. This matters
					' because a parameter can belong to only one command's collection.
					command.Parameters.AddRange(requestItem.SQLParameters.ToArray())
					adapter.SelectCommand = command
					table.BeginLoadData()
					adapter.Fill(table)
					table.EndLoadData()
					' With MaxRows 500 and 750 rows returned, the first 500 are kept and the entry
					' is flagged. If MaxRows is Nothing, the comparison gives Nothing, which If
					' treats as False.
					If table.Rows.Count > requestItem.MaxRows Then
						requestItem.IsMaxRows = True
						table = table.AsEnumerable().Take(requestItem.MaxRows.Value).CopyToDataTable()
					End If
					requestItem.MasterData = table
					' The entry is cached before Finalise runs. If an earlier step throws, nothing
					' is added to the cache.
					CacheItemList.Add(requestItem)
					requestItem.Finalise(errorMessage, id, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					requestItem.Finalise(errorMessage, id, Nothing, Nothing, ex, False)
				Catch ex As Exception
					requestItem.Finalise(errorMessage, id, Nothing, ex, Nothing, False)
				Finally
					If dbConnection IsNot Nothing Then
						dbConnection.CloseConn()
					End If
					dbConnection.Dispose()
					adapter.Dispose()
				End Try
				' A failed load returns the unfiltered item, so its Success and error details
				' reach the caller.
				If Not requestItem.Success Then
					Return requestItem
				End If
			End If

			' This runs for both fresh and cached truncated results, so the handler fires on every
			' call that returns capped data.
			If requestItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(requestItem)
			End If
			Return requestItem.ApplyLinq(ConsignmentClientID)
		Finally
			' The outer Finally hides the hourglass on every exit, including the early failure
			' return.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ConsignmentClientID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' The parameter carries the client id, which may be Nothing when all clients are
			' wanted.
			Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)}
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ConsignmentClientID As Integer?)
		Me.ConsignmentClientID = ConsignmentClientID
	End Sub

	''' <summary>
	''' The copy carries the requested client id, not the cached one, so a broad cached entry is
	''' narrowed to what the caller asked for.
	''' </summary>
	Public Function ApplyLinq(ConsignmentClientID As Integer?) As CacheItem
		Dim filteredItem As New CacheItem(Me.ConsignmentClientID)
		filteredItem.ConsignmentClientID = ConsignmentClientID
		filteredItem.CacheItemID = CacheItemID
		filteredItem.CacheExpiryMins = CacheExpiryMins
		filteredItem.ExpiryDateTime = ExpiryDateTime
		filteredItem.ProcName = ProcName
		filteredItem.RootName = RootName
		filteredItem.RootDisplayName = RootDisplayName
		filteredItem.IsMaxRows = IsMaxRows
		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
			Dim rows As IEnumerable(Of DataRow)
			Try
				rows = (From row In MasterData.AsEnumerable()
				       Where (filteredItem.ConsignmentClientID Is Nothing OrElse (filteredItem.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = filteredItem.ConsignmentClientID))
				       Select row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for SalesOrderLine_InvalidServiceContractList", ex)
			End Try
			' CopyToDataTable throws on an empty sequence, so an empty match returns Clone
			' instead: the same columns with no rows.
			If rows IsNot Nothing AndAlso rows.Count > 0 Then
				filteredItem.MasterData = rows.CopyToDataTable()
			Else
				filteredItem.MasterData = MasterData.Clone()
			End If
		Else
			filteredItem.MasterData = MasterData.Copy()
		End If
		Return filteredItem
	End Function
End Class

Public Module Fields
	Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
	Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
	Public HASINVALIDSERVICECONTRACTSALESORDER As String = "HASINVALIDSERVICECONTRACTSALESORDER"
	Public HASNOINVALIDSERVICECONTRACTSALESORDER As String = "HASNOINVALIDSERVICECONTRACTSALESORDER"
	Public INVALIDSERVICECONTRACTCOUNT As String = "INVALIDSERVICECONTRACTCOUNT"
	Public INVALIDSERVICECONTRACTPENDINGTRANSFERCOUNT As String = "INVALIDSERVICECONTRACTPENDINGTRANSFERCOUNT"
	Public INVALIDSERVICECONTRACTSALESORDERID As String = "INVALIDSERVICECONTRACTSALESORDERID"
	Public INVALIDSERVICECONTRACTSALESORDERNO As String = "INVALIDSERVICECONTRACTSALESORDERNO"
End Module
End Namespace

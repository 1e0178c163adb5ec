' Loads rows from a stored procedure, filtered by a date range and five optional IDs, and keeps
' the results in a cache held by each API instance. Get first drops expired entries from
' CacheItemList. It then looks for a cached result whose filters cover the request. On a miss it
' runs the procedure with the stored credentials, cuts results that exceed the row limit, and
' caches the new item. In both cases ApplyLinq narrows the result by the four optional ID filters.
' CacheExists reads the same list by CacheItemID.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers


Namespace Silos.SalesOrderLine_ProcessingForeignAssetDecisionList

	Public Class API

#Region " Private Members "

		''' <summary>
		''' Supplies the server, database and login for the connection that is opened on every cache
		''' miss.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Cache Management "

#Region " Properties "

		''' <summary>
		''' Holds every cached result for this instance. Get removes expired entries from it, and
		''' adds a new entry after each successful load.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_ProcessingForeignAssetDecisionList"

#End Region

#Region " Cache Existence "

		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' Counts matches instead of testing for any match, so two items that share an ID
				' also give False.
				Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#End Region

#Region " Constructor "

		Public Sub New(
			appDbCredentials As AppDBCredentials
		)
			MyBase.New()
			_appDbCredentials = appDbCredentials

		End Sub

#End Region

#Region " Fill & Get "

		''' <summary>
		''' Checks the cache for the item and returns it if present, otherwise retrieves it
		''' </summary>
		Public Function [Get](
		 Optional ByVal DateFrom As Date? = Nothing,
		 Optional ByVal DateTo As Date? = Nothing,
		 Optional ByVal AssetModelID As Integer? = Nothing,
		 Optional ByVal AssetTypeID As Integer? = Nothing,
		 Optional ByVal ConsignmentClientID As Integer? = Nothing,
		 Optional ByVal ServiceContractID As Integer? = Nothing,
		 Optional ByVal ServiceTypeID As Integer? = Nothing
		) As CacheItem
			Dim CacheItem As New CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)
			CacheItem.ProcName = "usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList"
			CacheItem.RootName = "SalesOrderLine_ProcessingForeignAssetDecisionList"
			CacheItem.RootDisplayName = "SalesOrderLine_ProcessingForeignAssetDecisionList"
			Dim Msg As String = Nothing
			APSV.LastActivityDateTime = Date.Now
			Try
				' The loop bound is read only once, so each item present at the start is taken
				' once and re-added only if it has not expired. For example, with three items of
				' which one has expired, two remain.
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next
				' Items are checked newest expiry first, so the most recently cached matching
				' result wins.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					' A truncated result is missing rows, so it can answer only a request with
					' exactly the same filters.
					If item.IsMaxRows Then
						If Not ExactMatch(item.DateFrom, DateFrom) OrElse
						 Not ExactMatch(item.DateTo, DateTo) OrElse
						 Not ExactMatch(item.AssetModelID, AssetModelID) OrElse
						 Not ExactMatch(item.AssetTypeID, AssetTypeID) OrElse
						 Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse
						 Not ExactMatch(item.ServiceContractID, ServiceContractID) OrElse
						 Not ExactMatch(item.ServiceTypeID, ServiceTypeID) Then
							Continue For
						Else
							CacheItem = item
							Exit For
						End If
					Else
						' A full result matches when the dates and consignment client agree and
						' each other ID was either absent from the cached query or equal. For
						' example, a cached item with no AssetTypeID serves a request for
						' AssetTypeID 5, and ApplyLinq then narrows it.
						If ExactMatch(item.DateFrom, DateFrom) AndAlso
						 ExactMatch(item.DateTo, DateTo) AndAlso
						 If(item.AssetModelID Is Nothing, True, ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
						 If(item.AssetTypeID Is Nothing, True, ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
						 ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
						 If(item.ServiceContractID Is Nothing, True, ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso
						 If(item.ServiceTypeID Is Nothing, True, ExactMatch(item.ServiceTypeID, ServiceTypeID)) Then
							CacheItem = item
							Exit For
						End If
					End If
				Next
				' if the item did not exist then the CI which is still empty will be returned
				If CacheItem.MasterData Is Nothing Then
					' Reached only on a miss. The current tick count becomes the ID of the new
					' entry.
					CacheItem.CacheItemID = Date.Now.Ticks
					CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList)
					CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList)
					CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingForeignAssetDecisionList)
					Dim Conn As New Connection
					Dim Cmd As SqlCommand
					Dim TableAdapter As New SqlDataAdapter
					Dim UserTable As New DataTable
					Dim id As Long = Date.Now.Ticks
					CacheItem.Parameters = CacheItem.SQLParameters
					Try
						' hourglass
						APSV.ShowDALHourGlass?.Invoke()
						If Not Conn.OpenConn(
						 _appDbCredentials.Server,
						 _appDbCredentials.Database,
						 _appDbCredentials.UserName,
						 _appDbCredentials.Password
						) Then
							' A failed open is turned into an exception so that the general catch
							' below records it through Finalise.
							Throw New Exception(Conn.ConnectionError)
						End If
						Cmd = New SqlCommand With {
						 .Connection = Conn.Conn,
						 .CommandType = CommandType.StoredProcedure,
						 .CommandTimeout = CacheItem.QueryTimeout,
						 .CommandText = CacheItem.ProcName
						}
						Cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
						TableAdapter.SelectCommand = Cmd
						UserTable.BeginLoadData()
						TableAdapter.Fill(UserTable)
						UserTable.EndLoadData()
						' For example, with MaxRows 1000 and 1500 rows returned, IsMaxRows is set
						' and only the first 1000 rows are kept.
						If UserTable.Rows.Count > CacheItem.MaxRows Then
							CacheItem.IsMaxRows = True
							UserTable = UserTable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
						End If
						' The item is added to the cache only on this success path, before
						' Finalise runs. A failed query is never cached.
						CacheItem.MasterData = UserTable
						' cache it
						CacheItemList.Add(CacheItem)
						' update parent base item
						CacheItem.Finalise(Msg, id, Nothing, Nothing, Nothing, False)
					Catch ex As SqlException
						CacheItem.Finalise(Msg, id, Nothing, Nothing, ex, False)
					Catch ex As Exception
						CacheItem.Finalise(Msg, id, Nothing, ex, Nothing, False)
					Finally
						If Conn IsNot Nothing Then
							Conn.CloseConn()
						End If
						Conn.Dispose()
						TableAdapter.Dispose()
					End Try
					' A failed load returns the item as it is, skipping the max-rows handler and
					' ApplyLinq.
					If Not CacheItem.Success Then
						Return CacheItem
					End If
				End If
				If CacheItem.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
				End If
				' Dates and the consignment client need no filtering here, because the matching
				' rules above require them to be equal.
				Return CacheItem.ApplyLinq(
				 AssetModelID,
				 AssetTypeID,
				 ServiceContractID,
				 ServiceTypeID
				)
			Finally
				' Runs on every exit, including cache hits where the hourglass was never shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

	End Class

End Namespace

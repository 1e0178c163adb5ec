' Reads and saves sales orders through stored procedures and keeps read results in an in-memory
' cache. Get first resolves the web user, purges expired cache entries, then looks for a cached
' entry with the same SalesOrderID, and only queries the database when none is found. Save builds
' the parameter list, runs the save procedure, reads the order ID back from an output parameter,
' and expires related caches. Both methods update APSV.LastActivityDateTime and pair the hourglass
' callbacks so that the hide callback runs in a Finally block.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrder
Public Class API

#Region "Shared"

	''' <summary>
	''' These are instance members, not Shared, so each API instance keeps its own cache. With the
	''' default backing queue, TryTake removes from the front and Add appends to the back, which the
	''' purge loop in Get depends on.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrder"
	''' <summary>
	''' Returns True only when exactly one entry has this ID. Zero entries or duplicate entries both
	''' return False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	''' These credentials are used to open every connection this instance makes.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

	Public Function [Get](
	  Optional SalesOrderID? As Integer = Nothing,
	  Optional WebUID? As Integer = Nothing
	) As CacheItem


		' A cache hit replaces this object. When no hit is found, MasterData is still Nothing, and
		' the check below uses that to decide whether to query the database.
		Dim item As New CacheItem(
		  SalesOrderID:=SalesOrderID
		)
		item.ProcName = "usp_GetSalesOrder"
		item.RootName = "SalesOrder"
		item.RootDisplayName = "SalesOrder"
		Dim UserName As String = Nothing


		APSV.LastActivityDateTime = Date.Now
		Try
			' A web call without a user returns before any cache or database access.
			If APSV.IsWeb AndAlso Not WebUID.HasValue Then
				'Don't log Not Logged In
				item.Finalise(UserName, Nothing, Nothing, Nothing, Nothing, True)
				Return item
			End If


			If WebUID.HasValue Then
				'Coming from the Web so need to do an API.Get for the computed User
				Dim ciUser As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.[Get](WebUID)
				If Not ciUser.Success Then
					item.Finalise(UserName, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
					Return item
				End If
				UserName = ciUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If


			'Delete any Cache that has definitely expired whenever anyone tries to find something in the Cache
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next


			' Entries are visited newest expiry first, so when duplicates match, the most recently
			' refreshed one wins.
			For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
				If cachedItem.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then Continue For
					item = cachedItem
					Exit For
				End If

				If GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
					item = cachedItem
					Exit For
				End If
			Next

			If item.MasterData Is Nothing Then

				' These ticks become the CacheItemID that CacheExists looks up.
				item.CacheItemID = Date.Now.Ticks
				item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder)
				item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder)
				item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder)

				Dim conn As New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTicks As Long = Date.Now.Ticks

				item.Parameters = item.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					cmd = New SqlCommand With {
					  .Connection = conn.Conn,
					  .CommandType = CommandType.StoredProcedure,
					  .CommandTimeout = item.QueryTimeout,
					  .CommandText = item.ProcName
					}

					cmd.Parameters.AddRange(item.SQLParameters.ToArray)
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()
					' If MaxRows is 500 and the procedure returns 612 rows, only the first 500 are
					' kept and IsMaxRows is set. This later triggers HandleDALIsMaxRows.
					If dt.Rows.Count > item.MaxRows Then
						item.IsMaxRows = True
						dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
					End If
					item.MasterData = dt
					' An entry is cached only after a successful fill. A failed query is never
					' cached, so the next Get tries the database again.
					CacheItemList.Add(item)
					item.Finalise(UserName, startTicks)

				Catch ex As SqlException
					item.Finalise(UserName, startTicks, Nothing, Nothing, ex)
				Catch ex As Exception
					item.Finalise(UserName, startTicks, Nothing, ex, Nothing)
				Finally
					conn?.CloseConn()
					conn.Dispose()
					da.Dispose()
				End Try

				' A failed fetch returns here and skips the max-rows handler.
				If Not item.Success Then Return item

			End If


			If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
			Return item

		Finally
			' This runs on every return path, including the early returns where the show callback
			' was never invoked.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Public Function Save(
	  ConsignmentClientID? As Integer,
	  OriginatorClientID? As Integer,
	  SalesOrderID? As Integer,
	  IsNonConforming As Boolean,
	  LocationID? As Integer,
	  CollectionAddressID? As Integer,
	  ExpectedPalletCount? As Integer,
	  IsChargeable As Boolean,
	  NonConformanceNotes As String,
	  OrderNotes As String,
	  SalesOrderTypeID? As Integer,
	  RepatriatedFromClientID? As Integer,
	  SalesOrderLoadID? As Integer,
	  TransportCost? As Decimal,
	  ClientInvoiceGroupID? As Integer,
	  ClientInvoiceGroupTypeID? As Integer
	) As ProcResult

		Dim SqlParameters As New List(Of SqlParameter)
		' UserName is never assigned in Save, so Finalise always receives Nothing for it.
		Dim UserName As String = Nothing


		APSV.LastActivityDateTime = Date.Now
		Try
			SqlParameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
			SqlParameters.Add(ParameterHelper.CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, OriginatorClientID))
			' This parameter is InputOutput, so Nothing can be sent in, and the procedure supplies
			' the ID that is read back after execution.
			SqlParameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
			SqlParameters.Add(ParameterHelper.CreateParameter("IsNonConforming", SqlDbType.Bit, ParameterDirection.Input, IsNonConforming))
			SqlParameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
			SqlParameters.Add(ParameterHelper.CreateParameter("CollectionAddressID", SqlDbType.Int, ParameterDirection.Input, CollectionAddressID))
			SqlParameters.Add(ParameterHelper.CreateParameter("ExpectedPalletCount", SqlDbType.Int, ParameterDirection.Input, ExpectedPalletCount))
			SqlParameters.Add(ParameterHelper.CreateParameter("IsChargeable", SqlDbType.Bit, ParameterDirection.Input, IsChargeable))
			SqlParameters.Add(ParameterHelper.CreateParameter("NonConformanceNotes", SqlDbType.VarChar, ParameterDirection.Input, NonConformanceNotes))
			SqlParameters.Add(ParameterHelper.CreateParameter("OrderNotes", SqlDbType.VarChar, ParameterDirection.Input, OrderNotes))
			SqlParameters.Add(ParameterHelper.CreateParameter("SalesOrderTypeID", SqlDbType.Int, ParameterDirection.Input, SalesOrderTypeID))
			SqlParameters.Add(ParameterHelper.CreateParameter("RepatriatedFromClientID", SqlDbType.Int, ParameterDirection.Input, RepatriatedFromClientID))
			SqlParameters.Add(ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLoadID))
			SqlParameters.Add(ParameterHelper.CreateParameter("TransportCost", SqlDbType.Money, ParameterDirection.Input, TransportCost))
			SqlParameters.Add(ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID))
			SqlParameters.Add(ParameterHelper.CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupTypeID))

			Dim pr As New ProcResult With {
			  .ProcName = "usp_SaveSalesOrder",
			  .RootName = "SalesOrder",
			  .Parameters = SqlParameters,
			  .ProcType = Constants.Enums.ProcType.SAVE
			}

			APSV.ShowDALHourGlass?.Invoke()
			Dim conn As New Framework.Connection
			Dim cmd As SqlCommand
			Dim startTicks As Long = Date.Now.Ticks

			Try
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If
				cmd = New SqlCommand With {
				 .Connection = conn.Conn,
				 .CommandType = CommandType.StoredProcedure,
				  .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder),
				  .CommandText = pr.ProcName
				}
				cmd.Parameters.AddRange(SqlParameters.ToArray)
				cmd.ExecuteNonQuery()
				' A DBNull output is treated as a failure. The thrown exception is caught below
				' and recorded on the result through Finalise.
				If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for SalesOrderID")
				Else
					pr.ReturnValue = cmd.Parameters("@SalesOrderID").Value
				End If
				' Only non-web callers record a web cache expiry here.
				If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16186)
				pr.Finalise(UserName, startTicks)

			Catch ex As SqlException
				pr.Finalise(UserName, startTicks, Nothing, Nothing, ex)
			Catch ex As Exception
				pr.Finalise(UserName, startTicks, Nothing, ex, Nothing)
			Finally
				' This runs whether the save succeeded or failed, and before the connection is
				' closed.
				CacheExpiry.ExpireSaveRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return pr

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLoad
''' <summary>
''' Data access for sales order loads. Each instance keeps its own cache list, so caches are not
''' shared between API instances.
''' </summary>
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem) 'This collection holds our SalesOrderLoad caches.
	Friend Property CacheName As String = "SalesOrderLoad" 'This should match the filename of this class. This is used for Cache Dependancy clearances.

	''' <summary>
	''' Add a ReadOnly Property called CacheExists. This takes an ID of the required cache, which can be null in certain circumstances.
	''' The ID is the SalesOrderLoadID, TypeID, etc. It returns True if a cache can be found in the BlockingCollection.
	''' To expire all caches in the BlockingCollection simply call CacheItemList.Clear()
	''' </summary>
	''' <param name="id"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' Matches on CacheItemID, not SalesOrderLoadID, and is True only when exactly one
			' entry has that ID; none or two matches both give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	'''   This method is used to query a new or existing cache. Upon completion of this method, the collection will contain the CacheItem
	'''   which the caller can then use to check the ResultCode, Errors, ActivityLog, etc.
	''' </summary>
	''' <param name="SalesOrderLoadID"></param>
	''' <returns>CacheItem</returns>
	''' <remarks></remarks>
	Public Function [Get](Optional ByVal SalesOrderLoadID? As Integer = Nothing) As CacheItem
		Dim Item As New CacheItem(SalesOrderLoadID)
		Item.ProcName = "usp_GetSalesOrderLoad"
		Item.RootName = "SalesOrderLoad"
		Item.RootDisplayName = "SalesOrderLoad"
		Dim Name As String = Nothing

		' This is updated on every call, cache hits included.
		APSV.LastActivityDateTime = Date.Now

		Try
			'Any stale cache items that have expired will be removed.
			For n As Integer = 1 To CacheItemList.Count
				Dim i As CacheItem = Nothing
				If CacheItemList.TryTake(i) AndAlso i.ExpiryDateTime > Date.Now Then CacheItemList.Add(i)
			Next

			'Looks for a cache that meets the criteria of MaxRows and SalesOrderLoadID
			For Each cachedItem As CacheItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)

				If cachedItem.IsMaxRows Then 'We can use any cache that has a MaxRows value higher than the one requested. This is because some users will have a higher security level than others who may only be able to fetch 20 rows. The security level is driven by the number of rows returned from the database.
					If ExactMatch(cachedItem.SalesOrderLoadID, SalesOrderLoadID) Then
						Item = cachedItem
						Exit For
					End If
				ElseIf ExactMatch(cachedItem.SalesOrderLoadID, SalesOrderLoadID) Then
					Item = cachedItem
					Exit For
				End If
			Next

			If Item.MasterData Is Nothing Then

				' Ticks give each newly fetched entry its own ID for CacheExists lookups.
				Item.CacheItemID = Date.Now.Ticks
				'The correctness of the data in the front end is paramount. AppCaching provides a massive performance bonus to this system, which is vital. However, there are some instances where we will
				'by-pass the cache and fetch the data straight from the database. One current example is getting the current PAYE table against an employee record. This needs to be 100% up to date. In cases
				'such as this, the CacheExpiryMins will be set to zero and the DataLayer will not save the cache as it's value will be zero.
				Item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetSalesOrderLoad)
				Item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetSalesOrderLoad)
				Item.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetSalesOrderLoad)

				Dim cn As New Connection
				Dim sqlCmd As SqlCommand
				Dim sqlDataAdapt As New SqlDataAdapter
				Dim dt As New DataTable
				Dim StartTicks As Long = Date.Now.Ticks

				Item.Parameters = Item.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()
					If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(cn.ConnectionError)
					End If
					sqlCmd = New SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = Item.QueryTimeout, .CommandText = Item.ProcName}
					sqlCmd.Parameters.AddRange(Item.SQLParameters.ToArray)
					sqlDataAdapt.SelectCommand = sqlCmd
					' Notifications, index upkeep and constraints are suspended while loading and
					' restored at EndLoadData.
					dt.BeginLoadData()
					sqlDataAdapt.Fill(dt)
					dt.EndLoadData()

					Dim CurrentRows As Integer = dt.Rows.Count()

					' MaxRows is nullable; when it is Nothing the comparison yields Nothing,
					' treated as False, so nothing is trimmed. Example: MaxRows of 20 with 35 rows
					' fetched keeps the first 20 and sets IsMaxRows.
					If CurrentRows > Item.MaxRows Then
						Item.IsMaxRows = True
						dt = dt.AsEnumerable.Take(Item.MaxRows.Value).CopyToDataTable
					End If

					Item.MasterData = dt

					' Only a successful fill reaches this point, so failed fetches are never
					' cached.
					CacheItemList.Add(Item)
					Item.Finalise(Name, StartTicks)
				Catch err As SqlException
					Item.Finalise(Name, StartTicks, , , err)
				Catch ex As Exception
					Item.Finalise(Name, StartTicks, , ex)
				Finally
					If cn IsNot Nothing Then
						cn.CloseConn()
					End If
					cn.Dispose()
					sqlDataAdapt.Dispose()
				End Try

				' Failures return early and skip the MaxRows handler, but the outer Finally still
				' hides the hourglass.
				If Item.Success = False Then
					Return Item
				End If
			End If

			' This also runs on cache hits, so a truncated cached entry raises the handler every
			' time it is reused.
			If Item.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(Item)
			End If

			'Everything seems to be OK, so return the cache.
			Return Item
		Finally
			' This runs on cache hits as well, where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	Public Function Save(DriverName As String, HaulierBookingRef As String, HaulierID As Integer?, LoadTypeID As Integer?, Notes As String, SalesOrderLoadID As Integer?, VehicleReg As String,
						 ScheduledCollectionDate As Date?, ScheduledDeliveryDate As Date?) As ProcResult
		Dim SQLParameters As New List(Of SqlParameter)
		Dim ProcResult As ProcResult
		Dim StartTicks As Long
		Dim Name As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try
			SQLParameters.Add(ParameterHelper.CreateParameter("DriverName", SqlDbType.VarChar, ParameterDirection.Input, DriverName))
			SQLParameters.Add(ParameterHelper.CreateParameter("HaulierBookingRef", SqlDbType.VarChar, ParameterDirection.Input, HaulierBookingRef))
			SQLParameters.Add(ParameterHelper.CreateParameter("HaulierID", SqlDbType.Int, ParameterDirection.Input, HaulierID))
			SQLParameters.Add(ParameterHelper.CreateParameter("LoadTypeID", SqlDbType.Int, ParameterDirection.Input, LoadTypeID))
			SQLParameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			' InputOutput so that the ID set by the procedure comes back in this parameter and is
			' read after execution.
			SQLParameters.Add(ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLoadID))
			SQLParameters.Add(ParameterHelper.CreateParameter("VehicleReg", SqlDbType.VarChar, ParameterDirection.Input, VehicleReg))
			SQLParameters.Add(ParameterHelper.CreateParameter("ScheduledCollectionDate", SqlDbType.[Date], ParameterDirection.Input, ScheduledCollectionDate))
			SQLParameters.Add(ParameterHelper.CreateParameter("ScheduledDeliveryDate", SqlDbType.[Date], ParameterDirection.Input, ScheduledDeliveryDate))

			ProcResult = New ProcResult() With {.ProcName = "usp_SaveSalesOrderLoad", .RootName = "SalesOrderLoad", .Parameters = SQLParameters, .ProcType = Enums.ProcType.SAVE}

			APSV.ShowDALHourGlass?.Invoke()

			Dim cn As New Connection
			Dim sqlCmd As SqlCommand
			StartTicks = Date.Now.Ticks

			Try
				If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					Throw New Exception(cn.ConnectionError)
				End If
				sqlCmd = New SqlCommand() With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveSalesOrderLoad), .CommandText = ProcResult.ProcName}
				sqlCmd.Parameters.AddRange(SQLParameters.ToArray)
				sqlCmd.ExecuteNonQuery()

				' A missing ID becomes a failure and is reported through the general exception
				' handler.
				If sqlCmd.Parameters("@SalesOrderLoadID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for SalesOrderLoadID")
				Else
					ProcResult.ReturnValue = DirectCast(sqlCmd.Parameters("@SalesOrderLoadID").Value, Integer?)
				End If

				' The web cache expiry is only recorded when not running on the web side.
				If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(20461)

				ProcResult.Finalise(Name, StartTicks)
			Catch err As SqlException
				ProcResult.Finalise(Name, StartTicks, , , err)
			Catch ex As Exception
				ProcResult.Finalise(Name, StartTicks, , ex)
			Finally
				' This sits in Finally, so related caches are expired even when the save fails.
				CacheExpiry.ExpireSaveRelatedCache()
				If cn IsNot Nothing Then cn.CloseConn()
				cn.Dispose()
			End Try

			Return ProcResult
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace

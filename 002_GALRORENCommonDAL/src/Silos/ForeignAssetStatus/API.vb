Imports Microsoft.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.ForeignAssetStatus

	''' <summary>
	''' Each API instance keeps its own cache list, so items are shared only between calls on the
	''' same instance.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ForeignAssetStatus"
		''' <summary>
		''' True only when exactly one cached item has this id; ids come from DateTime.Now.Ticks.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Returns a filtered copy of a cached or freshly loaded item. A failed load returns the
		''' unfiltered item with Success False.
		''' </summary>
		Public Function [Get](Optional IsAllConsignment As Boolean = False, Optional IsAllOriginator As Boolean = False) As CacheItem

			Dim item As New CacheItem(IsAllConsignment, IsAllOriginator)
			item.ProcName = "usp_GetForeignAssetStatus"
			item.RootName = "ForeignAssetStatus"
			item.RootDisplayName = "ForeignAssetStatus"

			Dim errMsg As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try

				'Clear the cache of any expired items*********

				For i As Integer = 1 To CacheItemList.Count
					Dim discard As CacheItem = Nothing
					If CacheItemList.TryTake(discard) AndAlso discard.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(discard)
				Next

				'Get any currently cached items that match our criteria**************

				For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

					' A truncated item lacks the rows beyond MaxRows, so it may only serve a
					' request with the very same flags.
					If cachedItem.IsMaxRows Then
						If ExactMatch(cachedItem.IsAllConsignment, IsAllConsignment) AndAlso ExactMatch(cachedItem.IsAllOriginator, IsAllOriginator) Then
							item = cachedItem
							Exit For
						End If
					ElseIf (Not cachedItem.IsAllConsignment OrElse (cachedItem.IsAllConsignment = IsAllConsignment)) AndAlso
							(Not cachedItem.IsAllOriginator OrElse (cachedItem.IsAllOriginator = IsAllOriginator)) Then
						item = cachedItem
						Exit For

					End If
				Next

				' Still Nothing only when no cached item matched, since the new item has not been
				' loaded.
				If item.MasterData Is Nothing Then

					'Nothing cached matched our criteria so get what we need from the data layer*************************

					item.CacheItemID = DateTime.Now.Ticks
					' All three settings are read with the same id, 20321.
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForeignAssetStatus)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForeignAssetStatus)
					item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForeignAssetStatus)

					Dim dbConn As New Framework.Connection

					Dim comm As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim totalStart As Long = DateTime.Now.Ticks

					'Set the parameters for the stored procedure **************************

					item.Parameters = item.SQLParameters

					Try

						' Shown only when loading, but hidden in the outer Finally on every call,
						' cache hits included.
						APSV.ShowDALHourGlass?.Invoke()

						'Open a connection to sql server*****************

						If dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
							' A failed open becomes an exception so it is reported through the
							' generic Finalise branch.
							Throw New Exception(dbConn.ConnectionError)
						End If

						comm = New SqlCommand With {
									.Connection = dbConn.Conn,
									.CommandType = CommandType.StoredProcedure,
									.CommandTimeout = item.QueryTimeout,
									.CommandText = item.ProcName
								}

						' SQLParameters builds new SqlParameter objects on each call. A parameter
						' already held by another collection cannot be added, so the list stored
						' in item.Parameters is not reused here.
						comm.Parameters.AddRange(item.SQLParameters.ToArray)
						da.SelectCommand = comm

						dt.BeginLoadData() 'Turns off notifications, index maintenance, and constraints while loading data
						' The connection is already open here, so Fill leaves it open and
						' CloseConn in Finally closes it.
						da.Fill(dt) 'open connection, execute the stored proc, and close connection
						dt.EndLoadData()

						' With MaxRows Nothing the comparison is Nothing and nothing is truncated.
						' For example, 1200 rows with MaxRows 1000 keep the first 1000 and set
						' IsMaxRows. A MaxRows of 0 with any rows leaves nothing to copy, and
						' CopyToDataTable throws into the generic catch.
						If dt.Rows.Count > item.MaxRows Then
							item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
						End If

						item.MasterData = dt
						' Only a load that reached this point is cached.
						CacheItemList.Add(item)

						item.Finalise(errMsg, totalStart)

					Catch ex As SqlException
						item.Finalise(errMsg, totalStart, sqlexception:=ex)
					Catch ex As Exception
						item.Finalise(errMsg, totalStart, exception:=ex)
					Finally
						dbConn?.CloseConn()
						dbConn.Dispose()
						da.Dispose()
					End Try

					' Callers must check Success; a failure skips the max-rows handler and
					' ApplyLinq.
					If item.Success = False Then
						Return item
					End If

				End If

				If item.IsMaxRows = True Then
					' Raised for cache hits as well as fresh loads whenever the served item was
					' truncated.
					APSV.HandleDALIsMaxRows?.Invoke(item)
				End If

				' Filter with the requested flags, because the matched item may hold rows for a
				' broader request.
				Return item.ApplyLinq(IsAllConsignment, IsAllOriginator)

			Finally

				APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
			Inherits Framework.CacheItem

		Public Property IsAllConsignment As Boolean
		Public Property IsAllOriginator As Boolean

		''' <summary>
		''' New parameter objects on every call; both flags go to the procedure as bits.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get

				'Normally you would put the parameters for the stored procedure in here.
				'In the cache, this is what makes it unique from those of a different parameter value.

				Return New List(Of SqlClient.SqlParameter) From {
							GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsAllConsignment", SqlDbType.Bit, ParameterDirection.Input, IsAllConsignment),
							GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsAllOriginator", SqlDbType.Bit, ParameterDirection.Input, IsAllOriginator)
						}

			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get

				'Normally the LinqParameters should be the same as the SqlParameters

				Dim list As New List(Of SqlClient.SqlParameter)

				list.AddRange(SQLParameters)
				Return list

			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(IsAllConsignment As Boolean, IsAllOriginator As Boolean)
			Me.IsAllConsignment = IsAllConsignment
			Me.IsAllOriginator = IsAllOriginator
		End Sub

		''' <summary>
		''' Builds a new item from this one's rows, so the cached item and its MasterData are not
		''' changed.
		''' </summary>
		Public Function ApplyLinq(IsAllConsignment As Boolean, IsAllOriginator As Boolean) As CacheItem

			'We return a new CacheItem so that different ApplyLinqs made on a single DTO do not affect each other
			'The MasterData is cloned when there is no Linq to apply so that any modification of the returned DataTable does not affect the cached DataTable.

			Dim itemToReturn As New CacheItem(Me.IsAllConsignment, Me.IsAllOriginator)
			' The returned item records the requested flags, not the ones the cache was loaded
			' with.
			itemToReturn.IsAllConsignment = IsAllConsignment
			itemToReturn.IsAllOriginator = IsAllOriginator
			itemToReturn.CacheItemID = CacheItemID
			itemToReturn.CacheExpiryMins = CacheExpiryMins
			itemToReturn.ExpiryDateTime = ExpiryDateTime
			itemToReturn.ProcName = ProcName
			itemToReturn.RootName = RootName
			itemToReturn.RootDisplayName = RootDisplayName
			itemToReturn.IsMaxRows = IsMaxRows

			' There are always two entries here, so the filter branch runs and the Copy branch
			' below is not reached.
			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

				Dim query As IEnumerable(Of DataRow)

				Try
					' A False flag keeps every row, and True keeps rows whose column is True. The
					' query runs here (ToList), so row.Field runs inside this Try, not at Count
					' and CopyToDataTable below.
					query = (From row In MasterData.AsEnumerable
								Where (Not itemToReturn.IsAllConsignment OrElse (itemToReturn.IsAllConsignment AndAlso row.Field(Of Boolean)(Fields.ISALLCONSIGNMENT))) AndAlso
													 (Not itemToReturn.IsAllOriginator OrElse (itemToReturn.IsAllOriginator AndAlso row.Field(Of Boolean)(Fields.ISALLORIGINATOR)))
								Select row).ToList()

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ForeignAssetStatus", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, hence the schema-only Clone. Count
				' and CopyToDataTable read the list.
				If query IsNot Nothing AndAlso query.Count > 0 Then
					' If we need to convert the IEnumerable to a DataTable, use CopyToDataTable.
					' Note that this requires a reference to System.Data.DataSetExtensions.
					itemToReturn.MasterData = query.CopyToDataTable
				Else
					'Even if query has no results we stil want to have a datatable with the same columns and datatypes as the cache, so that the client can bind a grid to it etc.
					itemToReturn.MasterData = MasterData.Clone
				End If
			Else
				' Copy takes schema and rows, detached from the cached table.
				itemToReturn.MasterData = MasterData.Copy
			End If

			Return itemToReturn

		End Function

	End Class

End Namespace

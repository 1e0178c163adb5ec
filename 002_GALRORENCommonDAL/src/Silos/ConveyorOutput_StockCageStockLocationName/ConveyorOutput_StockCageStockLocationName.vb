' Reads stock cage location names for conveyor output from a stored procedure and caches each
' result set in memory with an expiry time. API.Get first drops expired items, then reuses a
' suitable cached item or loads a new one from the database. It then hands back a filtered copy
' that is built by CacheItem.ApplyLinq. The Fields module holds the column names used in that
' filter.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos.ConveyorOutput_StockCageStockLocationName

Namespace Silos.ConveyorOutput_StockCageStockLocationName
	Public Class CacheExpiry

	End Class

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ConveyorOutput_StockCageStockLocationName"
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Get loaded SQL workset. If refreshRequired or the underlying SQL DataTable was not loaded, then perform a refresh.
		''' </summary>
		''' <returns><see cref="CacheItem"/> DataTable is a copy of the actual cache SQL DataTable and can therefore be
		''' safely manipulated without affecting the underlying data.</returns>
		''' <remarks>Cache item may have been replaced in <see cref="CacheItemList"/>. Any reference to current cache item
		''' should be invalidated and re-established by holding onto the <seealso cref="CacheItem.CacheItemID"/></remarks>
		Public Function [Get](Optional ConveyorModeID As Integer? = Nothing) As CacheItem
			Dim result As New CacheItem(ConveyorModeID) With {
				.ProcName = "usp_GetConveyorOutput_StockCageStockLocationName",
				.RootName = "ConveyorOutput_StockCageStockLocationName",
				.RootDisplayName = "ConveyorOutput_StockCageStockLocationName"
			}
			Dim beginContext As String = Nothing

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				' The count is read once, so each item present at the start is taken exactly once
				' and re-added only if it has not expired; expired items are dropped.
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
				Next
				' Newest expiry is searched first.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					' A truncated item holds only part of the rows, so it is reused only for a
					' matching ConveyorModeID. A complete item loaded with no ConveyorModeID can
					' serve any request, because ApplyLinq filters it afterwards.
					If item.IsMaxRows Then
						If item.ConveyorModeID.ExactMatch(ConveyorModeID) Then
							result = item
							Exit For
						End If
					Else
						If item.ConveyorModeID Is Nothing OrElse
									item.ConveyorModeID.ExactMatch(ConveyorModeID) Then
							result = item
							Exit For
						End If
					End If
				Next
				' MasterData is still Nothing only when no cached item was chosen, so this is a
				' cache miss.
				If result.MasterData Is Nothing Then
					result.CacheItemID = Now.Ticks
					result.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorOutput_StockCageStockLocationName)
					result.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorOutput_StockCageStockLocationName)
					result.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorOutput_StockCageStockLocationName)
					Dim conn As New Connection
					Dim command As SqlClient.SqlCommand
					Dim adapter As New SqlClient.SqlDataAdapter
					Dim table As New DataTable
					Dim beginDateTicks As Long = Now.Ticks
					result.Parameters = result.SQLParameters
					Try
						Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						Else
							command = New SqlClient.SqlCommand() With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = result.QueryTimeout,
								.CommandText = result.ProcName
							}
							command.Parameters.AddRange(result.SQLParameters.ToArray())
							adapter.SelectCommand = command
							table.BeginLoadData()
							adapter.Fill(table)
							table.EndLoadData()
							Dim rowCount As Integer = table.Rows.Count
							' Example: with MaxRows 500 and 620 returned rows, only the first 500
							' are kept and IsMaxRows is set. If MaxRows is Nothing, the comparison
							' is not True and nothing is trimmed.
							If rowCount > result.MaxRows Then
								result.IsMaxRows = True
								table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
							End If
							result.MasterData = table
							' The item is cached before Finalise runs, and only after a successful
							' fill.
							CacheItemList.Add(result)
							result.Finalise(beginContext, beginDateTicks)
						End If
					Catch ex As SqlClient.SqlException
						result.Finalise(beginContext, beginDateTicks, Nothing, Nothing, ex)
					Catch ex As Exception
						result.Finalise(beginContext, beginDateTicks, Nothing, ex)
					Finally
						If Not conn Is Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try
					' A failed load returns the unfiltered result with its error, and it is never
					' cached.
					If Not result.Success Then
						Return result
					End If
				End If
				If result.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)
				' The caller gets a new CacheItem with its own table, so the cached MasterData is
				' not handed out directly.
				Return result.ApplyLinq(ConveyorModeID)
			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property ConveyorModeID As Integer?

		''' <summary>
		''' Passes ConveyorModeID to the procedure, so a Nothing value gives a parameter with no
		''' mode filter.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					Helpers.ParameterHelper.CreateParameter("ConveyorModeID", SqlDbType.Int, ParameterDirection.Input, ConveyorModeID)
				}
			End Get
		End Property
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				LinqParameters = New List(Of SqlClient.SqlParameter)
				LinqParameters.AddRange(SQLParameters)
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(ConveyorModeID As Integer?)
			Me.ConveyorModeID = ConveyorModeID
		End Sub

		''' <summary>
		''' Copies the cache metadata into a new item, but sets ConveyorModeID to the requested
		''' value rather than the cached one. It then fills MasterData with only the rows for that
		''' mode.
		''' </summary>
		Public Function ApplyLinq(ConveyorModeID As Integer?) As CacheItem
			ApplyLinq = New CacheItem(Me.ConveyorModeID) With {
				.ConveyorModeID = ConveyorModeID,
				.CacheItemID = CacheItemID,
				.CacheExpiryMins = CacheExpiryMins,
				.ExpiryDateTime = ExpiryDateTime,
				.ProcName = ProcName,
				.RootName = RootName,
				.RootDisplayName = RootDisplayName,
				.IsMaxRows = IsMaxRows
			}

			' LinqParameters always has one entry here, so the filtering branch is the one that
			' runs.
			If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then

				Dim selection As IEnumerable(Of DataRow)
				Try
					' With no requested mode, every row is kept. Otherwise, only rows whose
					' CONVEYORMODEID equals it are kept. Example: a cached table with modes 1 and
					' 2, requested with 2, yields only the mode 2 rows.
					selection = (From row In MasterData Where
									ApplyLinq.ConveyorModeID Is Nothing OrElse
									(ApplyLinq.ConveyorModeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONVEYORMODEID) = ApplyLinq.ConveyorModeID)
									).Select(Function(row) row).ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for ConveyorOutput_StockCageStockLocationName", ex)
				End Try

				If Not selection Is Nothing AndAlso selection.Count > 0 Then
					ApplyLinq.MasterData = selection.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so an empty match returns a
					' schema-only clone with no rows.
					ApplyLinq.MasterData = MasterData.Clone
				End If
			Else
				ApplyLinq.MasterData = MasterData.Copy
			End If
		End Function

	End Class

	''' <summary>
	''' Column names of the result set, used when reading row fields.
	''' </summary>
	Public Module Fields
		Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
		Public FULLSTOCKCAGESTOCKLOCATIONNAME As String = "FULLSTOCKCAGESTOCKLOCATIONNAME"
		Public CONVEYORMODEID As String = "CONVEYORMODEID"
		Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
		Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
	End Module

End Namespace

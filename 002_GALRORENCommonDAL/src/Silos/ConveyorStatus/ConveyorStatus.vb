' Reads the conveyor status list from a parameterless stored procedure and keeps it in an
' in-memory cache with an expiry time. API.Get drops expired items, reuses the item with the
' latest expiry if one remains, and otherwise loads the table from the database and caches it.
' Because there are no parameters, any cached item can serve any request.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.ConveyorStatus

Namespace Silos.ConveyorStatus
	Public Class CacheExpiry

	End Class

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ConveyorStatus"
		''' <summary>
		''' True only when exactly one cached item has this ID.
		''' </summary>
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
		Public Function [Get]() As CacheItem
			' This placeholder is kept only when no cached item is found, and it then becomes the
			' item that is loaded and cached.
			Dim result As New CacheItem With {
				.ProcName = "usp_GetConveyorStatus",
				.RootName = "ConveyorStatus",
				.RootDisplayName = "ConveyorStatus"
			}
			Dim beginContext As String = Nothing

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				' The count is read once, so each starting item is taken once and re-added only
				' while its expiry is still in the future.
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
				Next
				' Picks the first item in descending expiry order, which is the one that expires
				' last.
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					result = item
					Exit For
				Next
				If result.MasterData Is Nothing Then
					result.CacheItemID = Now.Ticks
					result.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorStatus)
					result.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorStatus)
					result.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorStatus)
					Dim conn As New Connection
					Dim command As SqlClient.SqlCommand
					Dim adapter As New SqlClient.SqlDataAdapter
					Dim table As New DataTable
					Dim beginDateTicks As Long = Now.Ticks
					' Always an empty list, because the procedure takes no parameters.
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
							' Example: with MaxRows 200 and 350 rows, the table is cut to the
							' first 200 and IsMaxRows is set. If MaxRows is Nothing, nothing is
							' trimmed.
							If rowCount > result.MaxRows Then
								result.IsMaxRows = True
								table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
							End If
							result.MasterData = table
							' Only a successful fill reaches this line, so failed loads are never
							' cached.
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
					If Not result.Success Then
						Return result
					End If
				End If
				' The handler runs for both cached and freshly loaded items whenever the data was
				' truncated.
				If result.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)
				' Without an ApplyLinq step, the cached CacheItem instance itself is returned, so
				' callers share its MasterData table.
				Return result
			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Returns a new empty list on each read.
		''' </summary>
		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter)
			End Get
		End Property
		''' <summary>
		''' A copy of SQLParameters, which is always empty here.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				LinqParameters = New List(Of SqlClient.SqlParameter)
				LinqParameters.AddRange(SQLParameters)
			End Get
		End Property
	End Class

	''' <summary>
	''' Column names of the conveyor status result set.
	''' </summary>
	Public Module Fields
		Public CONVEYORSTATUSID As String = "CONVEYORSTATUSID"
		Public CONVEYORSTATUSNAME As String = "CONVEYORSTATUSNAME"
	End Module

End Namespace

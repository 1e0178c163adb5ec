' Serves rows of the usp_GetUndoDispatchApproval_ValidImport stored procedure from an in-memory
' cache kept by each API instance. Get purges expired entries and returns the latest-expiring
' entry with an exactly matching DispatchOrderID. On a miss it connects with the constructor's
' credentials, fills a DataTable, caps it at the configured row limit and caches it. Exceptions
' are handed to Finalise on the returned item, so callers check its Success instead of catching.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.UndoDispatchApproval_ValidImport
	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " Cache "

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "UndoDispatchApproval_ValidImport"
		''' <summary>
		''' Gives True only for exactly one cached item with this ID; zero or several matches give
		''' False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' This Get method returns the latest cache item, or load a new one if doesn't exist.
		''' </summary>
		Public Function [Get](Optional DispatchOrderID As Integer? = Nothing) As CacheItem

			' The With target is evaluated once, so dot-prefixed members keep referring to this
			' fresh item even when cacheResult later points at a cached one.
			Dim cacheResult As New CacheItem(DispatchOrderID)

			With cacheResult

				.ProcName = "usp_GetUndoDispatchApproval_ValidImport"
				.RootName = "UndoDispatchApproval_ValidImport"
				.RootDisplayName = "UndoDispatchApproval_ValidImport"

				Dim errorMessage As String = Nothing

				Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
				Try

					'clear old cache
					For i As Integer = 1 To CacheItemList.Count
						Dim item As CacheItem = Nothing
						' The count is taken before looping over a FIFO-backed collection, so
						' every item is removed once and re-added at the end only while unexpired.
						If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
					Next

					'now get unexpired cache item
					For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
						' Both branches use the identical ExactMatch check, and sorting by
						' descending ExpiryDateTime lets the newest match win.
						If item.IsMaxRows Then
							'validate max rows
							If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) Then
								Continue For
							End If
						Else
							If Not Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) Then
								Continue For
							End If
						End If
						cacheResult = item
						Exit For
					Next

					'need to load new data?
					If cacheResult.MasterData Is Nothing Then
						.CacheItemID = Date.Now.Ticks
						.QueryTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetUndoDispatchApproval_ValidImport) 'UndoDispatchApproval_ValidImport
						.CacheExpiryMins = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetUndoDispatchApproval_ValidImport) 'UndoDispatchApproval_ValidImport
						.MaxRows = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetUndoDispatchApproval_ValidImport) 'UndoDispatchApproval_ValidImport

						Dim conn As New Framework.Connection
						Dim command As SqlCommand
						Dim dap As New SqlDataAdapter
						Dim dtb As New DataTable
						Dim queryStartTicks As Long = Date.Now.Ticks

						.Parameters = .SQLParameters

						Try
							Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
							If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
								Throw New Exception(conn.ConnectionError)
							End If

							command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheResult.QueryTimeout, .CommandText = cacheResult.ProcName}

							' Each read of SQLParameters creates new objects, keeping them apart
							' from those in Parameters, since a SqlParameter may belong to only
							' one collection.
							command.Parameters.AddRange(.SQLParameters.ToArray)

							dap.SelectCommand = command
							dtb.BeginLoadData()
							dap.Fill(dtb)
							dtb.EndLoadData()

							' With MaxRows Nothing no trimming happens; with MaxRows 200 and 350
							' rows, IsMaxRows becomes True and the first 200 rows are kept.
							If dtb.Rows.Count > .MaxRows Then
								.IsMaxRows = True
								dtb = dtb.AsEnumerable().Take(.MaxRows.Value).CopyToDataTable()
							End If

							.MasterData = dtb
							' Reached only after a successful fill, so a failed load never enters
							' the cache and the next call queries the database again.
							CacheItemList.Add(cacheResult)
							.Finalise(errorMessage, queryStartTicks, Nothing, Nothing, Nothing, False)

						Catch ex As SqlException
							cacheResult.Finalise(errorMessage, queryStartTicks, Nothing, Nothing, ex, False)

						Catch ex As Exception
							cacheResult.Finalise(errorMessage, queryStartTicks, Nothing, ex, Nothing, False)

						Finally
							If conn IsNot Nothing Then conn.CloseConn()
							conn.Dispose()
							dap.Dispose()
						End Try

						'check cache success
						If Not .Success Then
							Return cacheResult
						End If
					End If

					' Applies to cache hits too, so the handler is invoked every time a capped
					' item is returned.
					If cacheResult.IsMaxRows Then
						'optional tracking
						Global.GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheResult)
					End If

					'return the cached data!
					Return cacheResult

				Finally
					'any tidy up goes here
					Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
				End Try

			End With

		End Function

	End Class
End Namespace

' Serves the title list from a per-instance, time-expiring cache and writes titles back through
' stored procedures. Get first purges expired entries from CacheItemList and reuses the
' latest-expiring survivor. Only when none is left does it run usp_GetTitle, then caches the
' capped result for later calls. Save runs usp_SaveTitle with an in/out ID and expires related
' caches whether or not the save succeeded. Both methods stamp APSV.LastActivityDateTime, wrap
' their work in the hourglass show/hide callbacks, and report database errors through Finalise on
' the returned object rather than throwing.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Title
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Title"

	''' <summary>
	''' True only when exactly one cached item carries the given ID; zero matches or duplicate IDs
	''' both give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return (From item In CacheItemList
					Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	''' <summary>
	''' The caller receives the same object that stays in the cache, so changes made to it are seen
	''' by later calls.
	''' </summary>
	Public Function [Get]() As CacheItem

		Dim currentItem As New CacheItem With {.ProcName = "usp_GetTitle",
									 .RootName = "Title", .RootDisplayName = "Title"}
		Dim returnMessage As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try

			' Every item passes through the collection once: each is taken out and re-added only
			' if its expiry is still in the future, so expired entries drop out. The loop bound is
			' read once, at the starting count.
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next

			' Keeps the item with the latest expiry; if the collection is empty, the body never
			' runs and the new item built above is kept.
			For Each currentItem In (From item In CacheItemList
										   Order By item.ExpiryDateTime Descending)

				Exit For

			Next

			' A freshly built item has no MasterData, so this branch is the cache miss that goes
			' to the database.
			If currentItem.MasterData Is Nothing Then

				' The ticks of the load time become the ID that CacheExists matches on.
				currentItem.CacheItemID = Date.Now.Ticks
				currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTitle)
				currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTitle)
				currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTitle)

				Dim objConnection As New Connection()
				Dim objCommand As SqlCommand
				Dim dblAdaptor As New SqlDataAdapter()
				Dim dTable As New DataTable
				Dim epochStartTicks As Long = Date.Now.Ticks

				' Each read of SQLParameters builds a new list, so the command below gets
				' different parameter objects from the ones stored here.
				currentItem.Parameters = currentItem.SQLParameters

				Try

					APSV.ShowDALHourGlass?.Invoke()

					'open DB connection
					If objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						'Throw an error if unable to connect to the database.
						Throw New Exception(objConnection.ConnectionError)
					End If

					objCommand = New SqlCommand
					'execute the sql state
					With objCommand
						.Connection = objConnection.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = currentItem.QueryTimeout
						.CommandText = currentItem.ProcName
						.Parameters.AddRange(currentItem.SQLParameters.ToArray)
					End With
					dblAdaptor.SelectCommand = objCommand

					dTable.BeginLoadData()
					dblAdaptor.Fill(dTable)
					dTable.EndLoadData()

					Dim resultCount As Integer = dTable.Rows.Count
					' Caps the table at MaxRows. For example, 1,250 rows with MaxRows 1,000 sets
					' IsMaxRows and keeps the first 1,000 rows. If MaxRows is Nothing, the
					' comparison gives Nothing and the cap is skipped.
					If resultCount > currentItem.MaxRows Then
						currentItem.IsMaxRows = True
						dTable = dTable.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
					End If

					currentItem.MasterData = dTable

					' The item is cached before Finalise runs, so an exception raised earlier in
					' the load leaves nothing cached and the next call queries again.
					CacheItemList.Add(currentItem)

					currentItem.Finalise(returnMessage, epochStartTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException

					currentItem.Finalise(returnMessage, epochStartTicks, Nothing, Nothing, sqlEx, False)

				Catch Exception As Exception

					currentItem.Finalise(returnMessage, epochStartTicks, Nothing, Exception, Nothing, False)

				Finally

					If objConnection IsNot Nothing Then
						objConnection.CloseConn()
					End If

					objConnection.Dispose()
					dblAdaptor.Dispose()

				End Try

				' A failed load returns here and skips the max-rows handler.
				If currentItem.Success = False Then

					Return currentItem

				End If

			End If

			' This also fires for items served from the cache, because IsMaxRows stays set on the
			' stored item.
			If currentItem.IsMaxRows Then

				APSV.HandleDALIsMaxRows?.Invoke(currentItem)

			End If

			Return currentItem

		Finally

			' Runs on every exit, including cache hits where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

	Public Function Save(TitleID As Integer?, TitleName As String) As ProcResult

		Dim SQLParameters As New List(Of SqlParameter)
		Dim ReturnMessage As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try
			' TitleID is in/out: the value passed in goes to the procedure, and the procedure's
			' value is read back after execution.
			SQLParameters.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.InputOutput, TitleID))
			SQLParameters.Add(ParameterHelper.CreateParameter("TitleName", SqlDbType.VarChar, ParameterDirection.Input, TitleName))

			Dim ProcResult As New ProcResult With {.ProcName = "usp_SaveTitle", .RootName = "Title", .Parameters = SQLParameters, .ProcType = ProcType.SAVE}

			APSV.ShowDALHourGlass?.Invoke()

			Dim objConnection As New Connection
			Dim objCommand As SqlCommand
			Dim EpochStartTicks As Long = Date.Now.Ticks

			Try

				'open DB connection
				If objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					'Throw an error if unable to connect to the database.
					Throw New Exception(objConnection.ConnectionError)
				End If

				objCommand = New SqlCommand
				With objCommand
					.Connection = objConnection.Conn
					.CommandType = CommandType.StoredProcedure
					.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTitle)
					.CommandText = ProcResult.ProcName
					.Parameters.AddRange(SQLParameters.ToArray)
				End With
				objCommand.ExecuteNonQuery()

				' A null output ID counts as a failure and is handled by the generic catch below.
				If objCommand.Parameters("@TitleID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for TitleID")
				Else
					ProcResult.ReturnValue = DirectCast(objCommand.Parameters("@TitleID").Value, Integer?)
				End If

				' Outside the web host, the save also records a web cache expiry through
				' DBWebCacheExpiry.
				If APSV.IsWeb = False Then
					APSV.DataLayer.DBWebCacheExpiry.Save(16241)
				End If

				ProcResult.Finalise(ReturnMessage, EpochStartTicks, Nothing, Nothing, Nothing, False)

			Catch sqlEx As SqlException

				ProcResult.Finalise(ReturnMessage, EpochStartTicks, Nothing, Nothing, sqlEx, False)

			Catch Exception As Exception

				ProcResult.Finalise(ReturnMessage, EpochStartTicks, Nothing, Exception, Nothing, False)

			Finally

				' Runs after both success and failure, so related caches are expired even when the
				' save did not complete.
				CacheExpiry.ExpireSaveRelatedCache()

				If objConnection IsNot Nothing Then
					objConnection.CloseConn()
				End If

				objConnection.Dispose()

			End Try

			Return ProcResult

		Finally

			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

End Class
End Namespace

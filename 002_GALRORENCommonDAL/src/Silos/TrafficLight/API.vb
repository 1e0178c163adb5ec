' Serves traffic-light rows from a per-instance, time-expiring cache filled by
' usp_System_GetTrafficLight. Get purges expired entries from CacheItemList, then either reuses
' the latest-expiring survivor or loads and caps a fresh result. On the way out it passes the
' optional TrafficLightID to ApplyLinq. Choosing the cached item ignores the ID, so one cached
' load serves every ID requested. Errors during the load are recorded through Finalise on the
' returned item rather than thrown.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.TrafficLight
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "TrafficLight"

	''' <summary>
	''' True only for exactly one match; duplicates of the same ID give False.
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
	''' With no argument, TrafficLightID stays Nothing and is passed to ApplyLinq unchanged.
	''' </summary>
	Public Function [Get](Optional TrafficLightID? As Integer = Nothing) As CacheItem

		Dim currentItem As New CacheItem With {.ProcName = "usp_System_GetTrafficLight",
									 .RootName = "TrafficLight", .RootDisplayName = "TrafficLight"}
		Dim returnMessage As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try

			' Takes each item out once and re-adds only those not yet expired; the bound is fixed
			' at the starting count.
			For i As Integer = 1 To CacheItemList.Count
				Dim expiredItem As CacheItem = Nothing
				If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
			Next

			' Keeps the latest-expiring item, or the new empty item when the collection is empty.
			For Each currentItem In (From item In CacheItemList
										   Order By item.ExpiryDateTime Descending)

				Exit For

			Next

			If currentItem.MasterData Is Nothing Then

				currentItem.CacheItemID = Date.Now.Ticks
				currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetTrafficLight)
				currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetTrafficLight)
				currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetTrafficLight)

				Dim objConnection As New Connection()
				Dim objCommand As SqlCommand
				Dim dblAdaptor As New SqlDataAdapter()
				Dim dTable As New DataTable
				Dim epochStartTicks As Long = Date.Now.Ticks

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
					' With MaxRows 500 and 620 rows, IsMaxRows is set and 500 rows are kept; a
					' MaxRows of Nothing skips the cap.
					If resultCount > currentItem.MaxRows Then
						currentItem.IsMaxRows = True
						dTable = dTable.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
					End If

					currentItem.MasterData = dTable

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

				' A failed load is returned without calling ApplyLinq.
				If currentItem.Success = False Then

					Return currentItem

				End If

			End If

			If currentItem.IsMaxRows Then

				APSV.HandleDALIsMaxRows?.Invoke(currentItem)

			End If

			' This is the only place the ID is used; the cache lookup and the load above never use
			' it.
			Return currentItem.ApplyLinq(TrafficLightID)

		Finally

			' Hides the hourglass on every exit, cache hits included.
			APSV.HideDALHourGlass?.Invoke()

		End Try

	End Function

End Class
End Namespace

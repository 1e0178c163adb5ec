' Reads the full list of remote server types through usp_System_GetRemoteServerType with no
' filters, and keeps each fetched table in CacheItemList until it expires. Get prunes expired
' entries and takes the entry with the latest ExpiryDateTime if any remain. It calls the database
' only when none is left; the fetched table is capped at MaxRows and cached before it is returned.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.RemoteServerType

Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "RemoteServerType"

	Public Sub New(appDbCredentials as Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get]() As CacheItem

		Dim APIItem As New CacheItem
		APIItem.ProcName = "usp_System_GetRemoteServerType"
		APIItem.RootName = "RemoteServerType"
		APIItem.RootDisplayName = "RemoteServerType"
		Dim procFriendlyName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			'delete all expired CacheItems
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' Each entry is taken once and re-added only while it has not expired.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			'seek newest matching CacheItem
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' Any remaining entry can serve the request because every fetch uses the same
				' empty parameter list, so the first one in descending expiry order is taken.
				APIItem = item
				Exit For
			Next

			If APIItem.MasterData Is Nothing Then

				'no exact match found; must hit the database
				APIItem.CacheItemID = Now.Ticks
				APIItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
				APIItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)
				APIItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServerType)

				Dim DBConn As New Framework.Connection
				Dim SqlCmd As SqlCommand
				Dim adp As New SqlDataAdapter
				Dim dt As New DataTable
				Dim StartTime As Long = Date.Now.Ticks

				APIItem.Parameters = APIItem.SQLParameters

				Try

					' Shown only when the database is hit, while the outer Finally always hides
					' it.
					APSV.ShowDALHourGlass?.Invoke()

					If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(DBConn.ConnectionError)
					End If

					SqlCmd = New SqlCommand With {.Connection = DBConn.Conn,
																				.CommandType = CommandType.StoredProcedure,
																				.CommandTimeout = APIItem.QueryTimeout,
																				.CommandText = APIItem.ProcName}

					SqlCmd.Parameters.AddRange(APIItem.SQLParameters.ToArray)
					adp.SelectCommand = SqlCmd
					dt.BeginLoadData()
					adp.Fill(dt)
					dt.EndLoadData()

					'is max rows
					Dim rowCount As Integer = dt.Rows.Count
					' Example: with MaxRows 50 and 60 types returned, the first 50 are kept and
					' the entry is flagged; it is still reused as is later, since no filter
					' decides reuse here.
					If rowCount > APIItem.MaxRows Then
						APIItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(APIItem.MaxRows).CopyToDataTable
					End If

					APIItem.MasterData = dt
					CacheItemList.Add(APIItem)
					APIItem.Finalise(procFriendlyName, StartTime)


				Catch sqlex As SqlException
					APIItem.Finalise(procFriendlyName, StartTime, Nothing, Nothing, sqlex)
				Catch ex As Exception
					APIItem.Finalise(procFriendlyName, StartTime, Nothing, ex)
				Finally
					If DBConn IsNot Nothing Then DBConn.CloseConn()
					DBConn.Dispose()
					adp.Dispose()
				End Try

				' A failed fetch returns without the max-rows callback, and a failure before the
				' Add leaves the cache unchanged.
				If APIItem.Success = False Then Return APIItem

			End If

			If APIItem.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(APIItem)
			End If

			' Returned whole, without any row filtering.
			Return APIItem

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

End Namespace

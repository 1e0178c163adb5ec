' Gives cached reads plus direct saves and deletes of remote server records through three stored
' procedures, and opens every connection with the credentials passed to the constructor. Get first
' drops expired entries from CacheItemList. It then reuses the newest cached table that can answer
' the requested filters, and calls the database only when none fits; each fetched table is added
' to the list for later calls. Save and Delete always go to the database, record database failures
' in a ProcResult, and then ask CacheExpiry to expire related cache. Each public method stamps
' APSV.LastActivityDateTime and invokes the hide-hourglass callback as it ends.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RemoteServer

Public Class API

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

	''' <summary>
	''' Shared by every Get call on this instance. An entry is added only after its table is
	''' assigned, so every entry here has MasterData set.
	''' </summary>
	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "RemoteServer"

	Public Sub New(appDbCredentials as Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached entry has this ID, so zero or several matches both
			' give False; IDs come from Now.Ticks at fetch time.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ByVal RemoteServerID? As Integer = Nothing,
																  Optional ByVal ServerTypeID? As Integer = Nothing) As CacheItem

		Dim APIItem As New CacheItem(RemoteServerID, ServerTypeID)
		APIItem.ProcName = "usp_System_GetRemoteServer"
		APIItem.RootName = "RemoteServer"
		APIItem.RootDisplayName = "RemoteServer"
		Dim procFriendlyName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			'delete all expired CacheItems
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' Takes each entry from the front and puts it back at the back only while its
				' ExpiryDateTime is still in the future. The loop count is fixed at the start, and
				' the default queue ordering is FIFO, so each entry is visited once. Example:
				' three entries with one expired leave two.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			'seek newest matching CacheItem
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' A max-rows entry holds a truncated table, so it can answer only the same filter
				' pair; rows cut from it would be missing for any other request.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.RemoteServerID, RemoteServerID) AndAlso
						GeneralHelpers.ExactMatch(item.ServerTypeID, ServerTypeID) Then
						APIItem = item
						Exit For
					End If
				Else
					'match on filter value if item cache contains filter value
					If item.RemoteServerID Is Nothing OrElse GeneralHelpers.ExactMatch(item.RemoteServerID, RemoteServerID) Then
						' An entry fetched with a filter left as Nothing holds every value for
						' that column, so it can serve any requested value there. Example: an
						' entry with RemoteServerID Nothing and ServerTypeID 2 can serve a request
						' for RemoteServerID 7 with ServerTypeID 2.
						If item.ServerTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServerTypeID, ServerTypeID) Then
							APIItem = item
							Exit For
						End If
					End If
				End If
			Next

			' MasterData is still unset only when no cached entry was chosen, because cached
			' entries always carry a table.
			If APIItem.MasterData Is Nothing Then

				'no exact match found; must hit the database
				APIItem.CacheItemID = Now.Ticks
				' Timeout, cache lifetime and row cap are looked up for this procedure; MaxRows
				' drives the truncation below.
				APIItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
				APIItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
				APIItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServer)

				Dim DBConn As New Framework.Connection
				Dim SqlCmd As SqlCommand
				Dim adp As New SqlDataAdapter
				Dim dt As New DataTable
				Dim StartTime As Long = Date.Now.Ticks

				APIItem.Parameters = APIItem.SQLParameters

				Try

					' The hourglass is shown only on this database path, but the outer Finally
					' hides it on every call, cache hits included.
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
					' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
					' the entry is flagged, which later limits its reuse to exact filter matches.
					If rowCount > APIItem.MaxRows Then
						APIItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(APIItem.MaxRows).CopyToDataTable
					End If

					APIItem.MasterData = dt
					' The entry is cached before Finalise runs, while a failure before this point
					' leaves the cache unchanged.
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

				' A failed fetch is returned as is, which skips both the max-rows callback and
				' ApplyLinq.
				If APIItem.Success = False Then Return APIItem

			End If

			If APIItem.IsMaxRows Then
				' Also raised on cache hits, so callers hear about a truncated table each time it
				' is served.
				APSV.HandleDALIsMaxRows?.Invoke(APIItem)
			End If

			'get all relevant filtered rows from the DataTable
			Return APIItem.ApplyLinq(RemoteServerID, ServerTypeID)

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Writes one remote server record through usp_System_SaveRemoteServer. It returns a ProcResult
	''' whose ReturnValue is the RemoteServerID the procedure sends back, and database failures are
	''' recorded in it by Finalise.
	''' </summary>
	Public Function [Save](ByVal AdminName As String,
												ByVal DisplayName As String,
												ByVal EmailSignature As String,
												ByVal IsSecure As Boolean,
												ByVal LoginPassword As String,
												ByVal Port? As Integer,
												ByVal RemoteServerID? As Integer,
												ByVal RootFolder As String,
												ByVal ServerName As String,
												ByVal ServerTypeID? As Integer,
												ByVal UNCFolder As String,
												ByVal UserName As String,
												Optional ByVal ClientID? As Integer = Nothing) As Framework.ProcResult

		Dim Params As New List(Of SqlParameter)
		Dim procFriendlyName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			Params.Add(ParameterHelper.CreateParameter("AdminName", SqlDbType.VarChar, ParameterDirection.Input, AdminName))
			Params.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
			Params.Add(ParameterHelper.CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))
			Params.Add(ParameterHelper.CreateParameter("IsSecure", SqlDbType.Bit, ParameterDirection.Input, IsSecure))
			Params.Add(ParameterHelper.CreateParameter("LoginPassword", SqlDbType.VarChar, ParameterDirection.Input, LoginPassword))
			Params.Add(ParameterHelper.CreateParameter("Port", SqlDbType.Int, ParameterDirection.Input, Port))
			' This is the only InputOutput parameter; its value after execution becomes
			' ReturnValue.
			Params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.InputOutput, RemoteServerID))
			Params.Add(ParameterHelper.CreateParameter("RootFolder", SqlDbType.VarChar, ParameterDirection.Input, RootFolder))
			Params.Add(ParameterHelper.CreateParameter("ServerName", SqlDbType.VarChar, ParameterDirection.Input, ServerName))
			Params.Add(ParameterHelper.CreateParameter("ServerTypeID", SqlDbType.Int, ParameterDirection.Input, ServerTypeID))
			Params.Add(ParameterHelper.CreateParameter("UNCFolder", SqlDbType.VarChar, ParameterDirection.Input, UNCFolder))
			Params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))

			Dim SaveProcResult As New Framework.ProcResult With {.ProcName = "usp_System_SaveRemoteServer",
																													 .RootName = "RemoteServer",
																													 .Parameters = Params,
																													 .ProcType = Constants.Enums.ProcType.SAVE}

			APSV.ShowDALHourGlass?.Invoke()

			Dim DBConn As New Framework.Connection
			Dim SqlCmd As SqlCommand
			Dim StartTime As Long = Date.Now.Ticks

			Try

				If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(DBConn.ConnectionError)
				End If

				SqlCmd = New SqlCommand With {.Connection = DBConn.Conn,
									.CommandType = CommandType.StoredProcedure,
									.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveRemoteServer),
									.CommandText = SaveProcResult.ProcName}

				SqlCmd.Parameters.AddRange(Params.ToArray)
				SqlCmd.ExecuteNonQuery()

				' A DBNull output counts as a failure: the exception is caught below, recorded by
				' Finalise, and the web cache expiry step is skipped.
				If SqlCmd.Parameters("@RemoteServerID").Value Is System.DBNull.Value Then
					Throw New Exception("No value was returned for RemoteServerID")
				Else
					SaveProcResult.ReturnValue = SqlCmd.Parameters("@RemoteServerID").Value
				End If

				' Runs only outside the web host and only after the call and the ID read
				' succeeded, because any earlier exception jumps past it.
				If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16121)

				SaveProcResult.Finalise(procFriendlyName, StartTime)

			Catch sqlex As SqlException
				SaveProcResult.Finalise(procFriendlyName, StartTime, Nothing, Nothing, sqlex)
			Catch ex As Exception
				SaveProcResult.Finalise(procFriendlyName, StartTime, Nothing, ex)
			Finally
				' Runs in Finally, so related cache is expired even when the save failed.
				CacheExpiry.ExpireSaveRelatedCache()
				If DBConn IsNot Nothing Then DBConn.CloseConn()
				DBConn.Dispose()
			End Try

			' Errors while building parameters, before the inner Try, are not caught here and
			' reach the caller, though the hourglass is still hidden.
			Return SaveProcResult

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

	''' <summary>
	''' Removes the record with the given ID through usp_System_DeleteRemoteServer. No output is
	''' checked, so success means only that the procedure ran without an exception.
	''' </summary>
	Public Function [Delete](ByVal RemoteServerID? As Integer,
													 Optional ByVal ClientID? As Integer = Nothing) As Framework.ProcResult

		Dim Params As New List(Of SqlParameter)
		Dim procFriendlyName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try

			Params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, RemoteServerID))

			Dim DeleteProcResult As New Framework.ProcResult With {.ProcName = "usp_System_DeleteRemoteServer",
																														 .RootName = "RemoteServer",
																														 .Parameters = Params,
																														 .ProcType = Constants.Enums.ProcType.DELETE}

			APSV.ShowDALHourGlass?.Invoke()

			Dim DBConn As New Framework.Connection
			Dim SqlCmd As SqlCommand
			Dim StartTime As Long = Date.Now.Ticks

			Try

				If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(DBConn.ConnectionError)
				End If

				SqlCmd = New SqlCommand With {.Connection = DBConn.Conn,
																			.CommandType = CommandType.StoredProcedure,
																			.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_DeleteRemoteServer),
																			.CommandText = DeleteProcResult.ProcName}

				SqlCmd.Parameters.AddRange(Params.ToArray)
				SqlCmd.ExecuteNonQuery()

				If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(16083)

				DeleteProcResult.Finalise(procFriendlyName, StartTime)

			Catch sqlex As SqlException
				DeleteProcResult.Finalise(procFriendlyName, StartTime, Nothing, Nothing, sqlex)
			Catch ex As Exception
				DeleteProcResult.Finalise(procFriendlyName, StartTime, Nothing, ex)
			Finally
				' As with Save, delete-related cache is expired whether or not the call succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()
				If DBConn IsNot Nothing Then DBConn.CloseConn()
				DBConn.Dispose()
			End Try

			Return DeleteProcResult

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

End Namespace

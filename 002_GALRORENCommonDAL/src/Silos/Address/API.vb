' Reads, saves and deletes address records through stored procedures, keeping read results in an
' in-memory cache held by this API instance. Get first drops expired entries, then looks for a
' cached entry with the same AddressID, and only queries the database on a miss, adding the new
' entry to the cache. Save and Delete each build parameters and a ProcResult, run their procedure
' on a fresh connection, and expire related caches afterwards. Every outcome goes through Finalise
' so timing and logging happen in one place. The busy indicator is hidden in an outer Finally on
' every path.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Address
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Holds every cached Get result for this instance; an entry is added only once its
		''' MasterData has been set.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Address"

#Region "CacheExists"

		''' <summary>
		''' True only when exactly one cached entry has this ID, so both a missing ID and a
		''' duplicated one give False. IDs are the creation time in ticks.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(ByVal item As CacheItem) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region "Get Address"

		Public Function [Get](Optional ByVal AddressID As Integer? = Nothing) As CacheItem

			' Starts as an uncached item. If the search below finds a match it is replaced by the
			' cached instance; otherwise this one is filled and cached.
			Dim details As New CacheItem(AddressID)

			' Proc Information
			details.ProcName = "usp_GetAddress"
			details.RootName = "Address"
			details.RootDisplayName = "Address"

			' Web Information
			Dim webUserName As String = Nothing

			' DAL Information
			GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				' Expiry / Max Rows
				For i As Integer = 1 To CacheItemList.Count
					' Takes each entry once and puts back only the unexpired ones. The
					' collection's default queue is first-in first-out, so Count takes visit every
					' entry once.
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				' Get Cache Match
				For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

					' Entries are searched from the latest expiry down, so the freshest match
					' wins. Entries flagged IsMaxRows are matched by the same exact AddressID
					' test.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.AddressID, AddressID) Then
							details = item
							Exit For
						Else
							Continue For
						End If
					End If

					If GeneralHelpers.ExactMatch(item.AddressID, AddressID) Then
						details = item
						Exit For
					End If

				Next

				' Create New Item
				If details.MasterData Is Nothing Then

					' Only a cache miss reaches this point, since a hit brings its MasterData with
					' it. The tick count becomes the key that CacheExists checks.
					details.CacheItemID = Date.Now.Ticks
					details.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress)
					details.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress)
					details.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress)

					Dim connection As New Framework.Connection
					Dim command As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dataTable As New DataTable()
					Dim startTimer As Long = DateTime.Now.Ticks

					' Kept on the result so ParameterText can show them in logs and error
					' messages.
					details.Parameters = details.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()
						' A failed open is turned into an exception, so it is recorded as a DAL
						' error through the general catch.
						If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

						command = New SqlCommand
						With command
							.Connection = connection.Conn
							.CommandType = CommandType.StoredProcedure
							.CommandTimeout = details.QueryTimeout
							.CommandText = details.ProcName
						End With

						' sqlAdapter Settings
						command.Parameters.AddRange(details.SQLParameters.ToArray)
						adapter.SelectCommand = command
						dataTable.BeginLoadData()
						adapter.Fill(dataTable)
						dataTable.EndLoadData()

						' Max Rows
						Dim rowCount As Integer = dataTable.Rows.Count
						' Results above the configured limit are cut to the first MaxRows rows and
						' flagged, for example a limit of 500 with 620 rows keeps 500. If MaxRows
						' has no value the comparison is Nothing and the branch is skipped.
						If rowCount > details.MaxRows Then
							details.IsMaxRows = True
							dataTable = dataTable.AsEnumerable.Take(details.MaxRows.Value).CopyToDataTable
						End If
						details.MasterData = dataTable

						' Cached before Finalise, so failures raised earlier never enter the
						' cache.
						CacheItemList.Add(details)
						details.Finalise(webUserName, startTimer, Nothing, Nothing, Nothing)

					Catch ex As SqlException
						details.Finalise(webUserName, startTimer, sqlException:=ex)

					Catch ex As Exception
						details.Finalise(webUserName, startTimer, exception:=ex)

					Finally
						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						adapter.Dispose()
					End Try

					' A failed read returns here, without the max-rows callback.
					If details.Success = False Then
						Return details
					End If

				End If

				' Runs for cache hits as well as fresh reads, so every return of a truncated
				' result notifies the handler.
				If details.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(details)

				Return details
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

#Region "Save Address"

		Public Function Save(ByVal Address1 As String, ByVal Address2 As String, ByVal Address3 As String, ByVal AddressID As Integer?, ByVal County As String, ByVal PostCode As String, ByVal Town As String) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim procResult As ProcResult
			Dim webUserName As String = Nothing
			APSV.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
				parameters.Add(ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
				parameters.Add(ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
				' The only in-out parameter; its value is read back after execution and becomes
				' ReturnValue.
				parameters.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
				parameters.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
				parameters.Add(ParameterHelper.CreateParameter("PostCode", SqlDbType.VarChar, ParameterDirection.Input, PostCode))
				parameters.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))

				procResult = New ProcResult With {.ProcName = "usp_SaveAddress",
		                                          .RootName = "Address",
		                                          .Parameters = parameters,
		                                          .ProcType = Constants.Enums.ProcType.SAVE}

				APSV.ShowDALHourGlass?.Invoke()

				Dim connection As New Framework.Connection
				Dim command As SqlCommand
				Dim startTimer As Long = DateTime.Now.Ticks

				Try
					If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(connection.ConnectionError)
					End If

					command = New SqlCommand With {.Connection = connection.Conn,
		                                           .CommandType = CommandType.StoredProcedure,
		                                           .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAddress),
		                                           .CommandText = procResult.ProcName}
					command.Parameters.AddRange(parameters.ToArray)

					command.ExecuteNonQuery()

					' A DBNull here is turned into an exception, so the general catch records a
					' DAL error instead of a success.
					If command.Parameters("@AddressID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for AddressID")
					Else
						procResult.ReturnValue = DirectCast(command.Parameters("@AddressID").Value, Integer?)
					End If

					' Only non-web callers record the database cache expiry.
					If Not APSV.IsWeb Then
						' Expire any related Cache.  The related info has been recorded in the DB, so no need for us to add anything.
						APSV.DataLayer.DBWebCacheExpiry.Save(16157)
					End If

					procResult.Finalise(webUserName, startTimer, Nothing, Nothing, Nothing)

				Catch ex As SqlException
					procResult.Finalise(webUserName, startTimer, sqlException:=ex)

				Catch ex As Exception
					procResult.Finalise(webUserName, startTimer, exception:=ex)

				Finally
					' Runs in Finally, so related caches are expired even when the save fails.
					CacheExpiry.ExpireSaveRelatedCache()
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
				End Try

				' Failures inside the inner block are reported through the result, not rethrown.
				Return procResult
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region

#Region "Delete Address"

		''' <summary>
		''' Mirrors Save but sends one input-only AddressID and sets no ReturnValue. The affected
		''' row count is not checked, so an ID that does not exist still ends in success unless the
		''' procedure raises an error.
		''' </summary>
		Public Function Delete(ByVal AddressID As Integer?) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim procResult As ProcResult
			Dim webUserName As String = Nothing
			APSV.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))

				procResult = New ProcResult With {.ProcName = "usp_DeleteAddress",
		                                          .RootName = "Address",
		                                          .Parameters = parameters,
		                                          .ProcType = Constants.Enums.ProcType.DELETE}

				APSV.ShowDALHourGlass?.Invoke()

				Dim connection As New Framework.Connection
				Dim command As SqlCommand
				Dim startTimer As Long = DateTime.Now.Ticks

				Try
					If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(connection.ConnectionError)
					End If

					command = New SqlCommand With {.Connection = connection.Conn,
		                                           .CommandType = CommandType.StoredProcedure,
		                                           .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAddress),
		                                           .CommandText = procResult.ProcName}
					command.Parameters.AddRange(parameters.ToArray)

					command.ExecuteNonQuery()

					If Not APSV.IsWeb Then
						' Expire any related Cache.  The related info has been recorded in the DB, so no need for us to add anything.
						APSV.DataLayer.DBWebCacheExpiry.Save(16151)
					End If

					procResult.Finalise(webUserName, startTimer, Nothing, Nothing, Nothing)

				Catch ex As SqlException
					procResult.Finalise(webUserName, startTimer, sqlException:=ex)

				Catch ex As Exception
					procResult.Finalise(webUserName, startTimer, exception:=ex)

				Finally
					' As in Save, related caches are expired in Finally whatever the outcome.
					CacheExpiry.ExpireDeleteRelatedCache()
					If connection IsNot Nothing Then connection.CloseConn()
					connection.Dispose()
				End Try

				Return procResult
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

#End Region
	End Class
End Namespace

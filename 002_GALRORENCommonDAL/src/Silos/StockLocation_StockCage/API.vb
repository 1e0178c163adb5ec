' Reads and saves StockLocation_StockCage records through stored procedures, and keeps read
' results in an in-memory cache of CacheItem objects. Get removes expired entries and looks for
' one whose StockLocationID matches the request. It goes to the database only when no match is
' found, and adds the new result to the shared CacheItemList. Save runs the save procedure, reads
' back the StockLocationID output parameter and then expires save-related cache through
' CacheExpiry. Both methods stamp APSV.LastActivityDateTime and hide the hourglass in a Finally
' block.
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_StockCage

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Shared by every Get call on this instance; an entry stays until its ExpiryDateTime
		''' passes and a later Get removes it.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "StockLocation_StockCage"

#Region "Cache Handling"
		Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
			Get
				' True only when exactly one entry has this ID, so zero or duplicate entries both
				' give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' Database errors inside the query block are recorded on the returned item by Finalise
		''' rather than thrown, so callers check Success.
		''' </summary>
		Public Function [Get](Optional ByVal StockLocationID As Integer? = Nothing) As CacheItem
			' Starts as a new request item; it is replaced by a cached entry if one matches, and
			' the MasterData check below decides whether the database is queried.
			Dim ci As New CacheItem(StockLocationID)
			ci.ProcName = "usp_GetStockLocation_StockCage"
			ci.RootName = "StockLocation_StockCage"
			ci.RootDisplayName = "StockLocation_StockCage"

			Dim ErrorText As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try

				'Clear caches that have expired
				For i As Integer = 1 To CacheItemList.Count
					' Each entry present at loop start is taken out once and put back only if it
					' has not expired. An entry whose ExpiryDateTime equals the current moment is
					' dropped.
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				'See if the criteria are in the cache
				For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) Then
							ci = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) Then
							ci = item
							Exit For
						End If
					End If
				Next

				'If nothing was found, go to the db
				If ci.MasterData Is Nothing Then
					' The current time in ticks becomes the entry's ID, which is the value
					' CacheExists looks up.
					ci.CacheItemID = Date.Now.Ticks
					' Timeout, cache lifetime and row cap all come from per-procedure settings in
					' the data layer.
					ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCage)
					ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCage)
					ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCage)

					Using objConnection As New Connection, objDataAdapter As New SqlDataAdapter
						Dim objcommand As SqlCommand
						Dim objDataTable As New DataTable
						Dim FromCacheAtTicks = Date.Now.Ticks

						ci.Parameters = ci.SQLParameters

						Try
							APSV.ShowDALHourGlass?.Invoke

							If Not objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
								Throw New Exception(objConnection.ConnectionError)
							End If

							objcommand = New SqlCommand With {
								.Connection = objConnection.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = ci.QueryTimeout,
								.CommandText = ci.ProcName}

							objcommand.Parameters.AddRange(ci.SQLParameters.ToArray)

							'get the data from the db
							objDataAdapter.SelectCommand = objcommand
							objDataTable.BeginLoadData()
							objDataAdapter.Fill(objDataTable)
							objDataTable.EndLoadData()

							'truncate the result if necessary
							Dim TotalRows As Integer = objDataTable.Rows.Count

							' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set
							' and only the first 500 rows are kept.
							If TotalRows > ci.MaxRows Then
								ci.IsMaxRows = True
								objDataTable = objDataTable.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
							End If

							ci.MasterData = objDataTable
							' Added to the shared cache before Finalise runs, so later Get calls
							' with the same StockLocationID can reuse it.
							CacheItemList.Add(ci)

							ci.Finalise(ErrorText, FromCacheAtTicks)

						Catch SqlEx As SqlException
							ci.Finalise(ErrorText, FromCacheAtTicks, sqlException:=SqlEx)
						Catch ex As Exception
							ci.Finalise(ErrorText, FromCacheAtTicks, exception:=ex)
						Finally
							objConnection.CloseConn()
						End Try
					End Using

					' A failed load is returned at once, so the max-rows handler is not raised for
					' it.
					If Not ci.Success Then
						Return ci
					End If
				End If

				' Raised for truncated results whether they came fresh from the database or from
				' the cache.
				If ci.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(ci)
				End If

				'return the datarow(s)
				Return ci
			Finally
				APSV.HideDALHourGlass?.Invoke
			End Try

		End Function

		Public Function Save(
ByVal IsActive As Boolean, ByVal LayerCount As Integer?, ByVal StockLocationID As Integer?) As ProcResult

			Dim result As ProcResult

			Dim SqlParams As New List(Of SqlParameter)

			Dim ErrorText As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try

				'add parameters
				SqlParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, direction:=ParameterDirection.Input, value:=IsActive))
				SqlParams.Add(ParameterHelper.CreateParameter("LayerCount", SqlDbType.Int, direction:=ParameterDirection.Input, value:=LayerCount))
				' InputOutput, so the value the procedure writes back into this parameter becomes
				' the result's ReturnValue.
				SqlParams.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, direction:=ParameterDirection.InputOutput, value:=StockLocationID))

				result = New ProcResult With {
			.ProcName = "usp_SaveStockLocation_StockCage",
			.RootName = "StockLocation_StockCage",
			.Parameters = SqlParams,
			.ProcType = Constants.Enums.ProcType.SAVE}

				APSV.ShowDALHourGlass?.Invoke

				Using objConnection As New Connection

					Dim objcommand As SqlCommand
					Dim FromCacheAtTicks = Date.Now.Ticks

					Try
						If Not objConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(objConnection.ConnectionError)
						End If

						'update record in DB

						objcommand = New SqlCommand With {
										.Connection = objConnection.Conn,
										.CommandType = CommandType.StoredProcedure,
										.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveStockLocation_StockCage),
										.CommandText = result.ProcName}

						objcommand.Parameters.AddRange(SqlParams.ToArray)
						objcommand.ExecuteNonQuery()

						' A DBNull output counts as failure; the throw is caught below and
						' recorded through Finalise.
						If objcommand.Parameters("@StockLocationID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for StockLocationID")
						Else
							result.ReturnValue = objcommand.Parameters("@StockLocationID").Value
						End If

						' Outside web mode, the data layer's DBWebCacheExpiry is also saved, using
						' the fixed value shown.
						If Not APSV.IsWeb Then
							APSV.DataLayer.DBWebCacheExpiry.Save(17895)
						End If

						result.Finalise(ErrorText, FromCacheAtTicks)

					Catch SqlEx As SqlException
						result.Finalise(ErrorText, FromCacheAtTicks, sqlException:=SqlEx)
					Catch ex As Exception
						result.Finalise(ErrorText, FromCacheAtTicks, exception:=ex)
					Finally
						' Runs whether the save succeeded or failed, so save-related cache is
						' expired either way.
						CacheExpiry.ExpireSaveRelatedCache()

						objConnection.CloseConn()
					End Try

				End Using

				' SQL and other errors from the command block are recorded in the ProcResult
				' instead of being thrown to the caller.
				Return result
			Finally
				APSV.HideDALHourGlass?.Invoke
			End Try
		End Function
	End Class

End Namespace

' Provides cached reads, plus saves and deletes, of RepatAssetActionFile rows through three stored
' procedures. Get first drops expired entries from CacheItemList. It then returns the newest live
' entry whose RepatAssetActionID matches. Only when nothing matches does it open a connection,
' fill a DataTable, trim it to MaxRows and add the new CacheItem to the list. Save and Delete run
' their procedures directly and, whether they succeed or fail, call CacheExpiry to clear this
' silo's cache and the FileRef_OrphanList cache, so the next Get reloads. Exceptions raised while
' talking to the database are caught and handed to Finalise on the returned object.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient
Imports Azure
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetActionFile

	#Region "API"

	Public Class API

		#Region "State Items Active"

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Per-instance cache of query results. Expired entries are pruned at the start of each
		''' Get, and the whole list is cleared by CacheExpiry after any save or delete.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "RepatAssetActionFile"

		#End Region

		#Region "State Items Inactive"

		#End Region

		#Region "State Control"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry carries this CacheItemID; the IDs are the tick
				' counts stamped in Get when an item is loaded.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		#End Region

		#Region "DB Get (usp_GetRepatAssetActionFile)"

		''' <summary>
		''' Returns either a cached item or a newly loaded one, and a failed load is returned rather
		''' than thrown, so callers should check Success.
		''' </summary>
		Public Function [Get](
				Optional ByVal RepatAssetActionID? As Integer = Nothing) As CacheItem

			Dim FunctionName As String = Nothing
			' Starts as an empty item for this filter. A cache hit replaces it with the cached
			' entry; otherwise this is the item filled from the database and cached below.
			Dim item As New CacheItem(RepatAssetActionID)
			item.ProcName = "usp_GetRepatAssetActionFile"
			item.RootName = "RepatAssetActionFile"
			item.RootDisplayName = "RepatAssetActionFile"

			APSV.LastActivityDateTime = DateTime.Now
			Try

				'expire old cache entries
				For i As Integer = 1 To CacheItemList.Count
					' Each pass takes one entry and puts it back only if it has not expired, so
					' taking Count entries cycles through the collection once. For example, with 3
					' entries of which 1 has expired, 3 are taken and 2 are put back.
					Dim cacheItem As CacheItem = Nothing
					If CacheItemList.TryTake(cacheItem) AndAlso cacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cacheItem)
				Next

				'get a live item if one exists
				For Each cacheItem In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
					' Entries are scanned with the latest expiry first, so the most recently
					' loaded match wins. A truncated max-rows entry is matched the same way as a
					' complete one.
					If cacheItem.IsMaxRows Then
						If cacheItem.RepatAssetActionID.ExactMatch(RepatAssetActionID) Then
							item = cacheItem
							Exit For
						End If
					Else
						If cacheItem.RepatAssetActionID.ExactMatch(RepatAssetActionID) Then
							item = cacheItem
							Exit For
						End If
					End If
				Next

				' MasterData is still Nothing only when no cached entry matched, so the database
				' is queried only on a miss.
				If item.MasterData Is Nothing Then

					' The current tick count becomes the entry's ID, which is what CacheExists
					' looks up.
					item.CacheItemID = Date.Now.Ticks
					' Timeout, cache lifetime and row cap are read per procedure from the data
					' layer's settings.
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetRepatAssetActionFile)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetRepatAssetActionFile)
					item.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetRepatAssetActionFile)

					Dim conn As New Connection

					Dim SQLCommand As SqlCommand
					Dim SQLDataAdapter As New SqlDataAdapter
					Dim datatable As New DataTable

					' Start time in ticks, passed to Finalise together with the outcome.
					Dim startTime As Long = Date.Now.Ticks

					'start
					item.Parameters = item.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						' OpenConn signals failure by returning False; turning that into an
						' exception routes it through the generic Catch to Finalise.
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						SQLCommand = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = item.QueryTimeout,
							.CommandText = item.ProcName
						}

						' SQLParameters builds a new list on each read, so the command receives
						' its own parameter list rather than the one stored in item.Parameters.
						SQLCommand.Parameters.AddRange(item.SQLParameters.ToArray)
						SQLDataAdapter.SelectCommand = SQLCommand

						' BeginLoadData and EndLoadData suspend notifications, index maintenance
						' and constraint checks while Fill loads the rows.
						datatable.BeginLoadData()
						SQLDataAdapter.Fill(datatable)
						datatable.EndLoadData()

						'check for maxrows
						If datatable.Rows.Count > item.MaxRows Then
							' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is
							' set and only the first 500 rows are kept. If MaxRows is Nothing, the
							' nullable comparison yields Nothing and no cap is applied.
							item.IsMaxRows = True
							datatable = datatable.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
						End If

						'success - run through GlobalHandlers
						item.MasterData = datatable
						' Only a successful fill reaches this line, so a failed load is not cached
						' and the next call queries again.
						CacheItemList.Add(item)
						item.Finalise(FunctionName, startTime)

					Catch sqlEx As SqlException

						'error - run through GlobalHandlers
						item.Finalise(FunctionName, startTime, Nothing, Nothing, sqlEx)

					Catch ex As Exception

						'error - run through GlobalHandlers
						item.Finalise(FunctionName, startTime, Nothing, ex)

					Finally

						' Connection and adapter are released on success and failure alike.
						If Not conn Is Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						SQLDataAdapter.Dispose()

					End Try

					' A failed load returns at once and skips the max-rows callback below.
					If Not item.Success Then
						Return item
					End If

				End If

				' Fires whenever the returned item was truncated, for cache hits as well as fresh
				' loads.
				If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
				Return item

			Finally
				' Runs on every exit path, including cache hits where ShowDALHourGlass was never
				' called.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		#End Region

		#Region "DB Save (usp_SaveRepatAssetActionFile)"

		''' <summary>
		''' RepatAssetActionFileID is sent as InputOutput, and the value the procedure leaves in it
		''' becomes result.ReturnValue.
		''' </summary>
		Public Function Save(
			ByVal FileRefID? As Integer,
			ByVal RepatAssetActionFileID? As Integer,
			ByVal RepatAssetActionID? As Integer) As ProcResult

			Dim FunctionName As String = Nothing
			Dim params As New List(Of SqlParameter)
			APSV.LastActivityDateTime = DateTime.Now

			Try
				params.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
				params.Add(ParameterHelper.CreateParameter("RepatAssetActionFileID", SqlDbType.Int, ParameterDirection.InputOutput, RepatAssetActionFileID))
				params.Add(ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

				Dim result As New ProcResult
				result.ProcName = "usp_SaveRepatAssetActionFile"
				result.RootName = "RepatAssetActionFile"
				result.Parameters = params
				result.ProcType = Enums.ProcType.SAVE

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection

				Dim SQLCommand As SqlCommand
				Dim startTime As Long = Date.Now.Ticks

				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					SQLCommand = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveRepatAssetActionFile),
						.CommandText = result.ProcName
					}

					SQLCommand.Parameters.AddRange(params.ToArray)
					SQLCommand.ExecuteNonQuery()

					' A DBNull output is treated as a failure and reaches Finalise through the
					' generic Catch.
					If SQLCommand.Parameters("@RepatAssetActionFileID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for RepatAssetActionFileID")
					Else
						result.ReturnValue = SQLCommand.Parameters("@RepatAssetActionFileID").Value
					End If

					result.Finalise(FunctionName, startTime)

				Catch sqlEx As SqlException

					result.Finalise(FunctionName, startTime, Nothing, Nothing, sqlEx)

				Catch ex As Exception

					result.Finalise(FunctionName, startTime, Nothing, ex)

				Finally

					' Cache clearing sits in Finally, so related caches are emptied even when the
					' save failed.
					Call CacheExpiry.ExpireSaveRelatedCache

					If Not conn Is Nothing Then
						conn.CloseConn()
					End If

					conn.Dispose()

				End Try

				Return result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		#End Region

		#Region "DB Delete (usp_DeleteRepatAssetActionFile)"

		''' <summary>
		''' Unlike Save, no output parameter is read back, so result.ReturnValue is left unset.
		''' </summary>
		Public Function Delete(
		ByVal RepatAssetActionFileID? As Integer) As ProcResult

			Dim FunctionName As String = Nothing
			Dim params As New List(Of SqlParameter)
			APSV.LastActivityDateTime = DateTime.Now

			Try
				params.Add(ParameterHelper.CreateParameter("RepatAssetActionFileID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionFileID))

				Dim result As New ProcResult
				result.ProcName = "usp_DeleteRepatAssetActionFile"
				result.RootName = "RepatAssetActionFile"
				result.Parameters = params
				result.ProcType = Enums.ProcType.DELETE

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection

				Dim SQLCommand As SqlCommand
				Dim startTime As Long = Date.Now.Ticks

				Try

					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					SQLCommand = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteRepatAssetActionFile),
						.CommandText = result.ProcName
					}

					SQLCommand.Parameters.AddRange(params.ToArray)
					SQLCommand.ExecuteNonQuery()

					result.Finalise(FunctionName, startTime)

				Catch sqlEx As SqlException

					result.Finalise(FunctionName, startTime, Nothing, Nothing, sqlEx)

				Catch ex As Exception

					result.Finalise(FunctionName, startTime, Nothing, ex)

				Finally

					' Cache clearing runs whether or not the delete succeeded.
					Call CacheExpiry.ExpireDeleteRelatedCache

					If Not conn Is Nothing Then
						conn.CloseConn()
					End If

					conn.Dispose()

				End Try

				Return result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		#End Region

		#Region "Local Handlers"


		#End Region

	End Class

	#End Region

	#Region "CacheExpiry"

	''' <summary>
	''' Both methods empty the FileRef_OrphanList cache and this silo's own cache in full through
	''' APSV.DataLayer, rather than removing only the affected entries.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Recreate this cache if table data has been saved
		''' - The necessary content of this method can be automatically re-created by the GenerateDACs T4 script
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

			'core related tables
			GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()		'from direct parent RepeatItem within this module
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()

			'custom related tables

		End Sub

		''' <summary>
		''' Recreate this cache if table data has been deleted
		''' - The necessary content of this method can be automatically re-created by the GenerateDACs T4 script
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()

			'core related tables
			GALROREN.Common.Helpers.APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()		'from direct parent RepeatItem within this module
			GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()

			'custom related tables

		End Sub

	End Class

	#End Region

	#Region "CacheItem"

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		#Region "Properties"

		Public Property RepatAssetActionID As Integer? = Nothing

		''' <summary>
		''' Rebuilt on each read from the current RepatAssetActionID, which is the procedure's only
		''' parameter.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID)}
			End Get
		End Property

		''' <summary>
		''' Returns the SQLParameters entries in a separate list.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim results As New List(Of SqlParameter)
				results.AddRange(Me.SQLParameters)
				Return results
			End Get
		End Property

		#End Region

		Public Sub New()
		End Sub

		Public Sub New(
			ByVal RepatAssetActionID As Integer?)

			Me.RepatAssetActionID = RepatAssetActionID
		End Sub

	End Class

	#End Region

End Namespace

Namespace Silos.RepatAssetActionFile
	''' <summary>
	''' Upper-case column names for the rows that Get loads into MasterData.
	''' </summary>
	Public Module Fields
		Public FILEREFID As String = "FILEREFID"
		Public REPATASSETACTIONFILEID As String = "REPATASSETACTIONFILEID"
		Public REPATASSETACTIONID As String = "REPATASSETACTIONID"
		Public ADDEDTEXT As String = "ADDEDTEXT"
		Public FILESUBTYPENAME As String = "FILESUBTYPENAME"
		Public FILEREFFULLNAME As String = "FILEREFFULLNAME"
	End Module
End Namespace

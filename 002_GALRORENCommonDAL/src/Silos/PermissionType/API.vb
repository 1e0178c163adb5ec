Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Namespace Silos.PermissionType

	''' <summary>
	''' Reads permission types through a stored procedure and keeps each result set in CacheItemList
	''' until its ExpiryDateTime passes.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Properties"

		''' <summary>The collection of caches</summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		''' <summary>The name of the cache.  this MUST correspond to the data source collection name below</summary>
		Friend Property CacheName() As String = "PermissionType"
		#End Region

#Region " Constructors"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region " Methods"

		''' <summary>Determines whether the specified ID exists in the cache</summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one entry has this ID; two entries sharing it also give
				' False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>WORK HORSE</summary>
		Public Function [Get](Optional ByVal IsNotReadOnly As Boolean = Nothing _
		, Optional ByVal PermissionTypeID As Integer? = Nothing _
		) As CacheItem
			' A Boolean's Nothing is False, so leaving IsNotReadOnly out requests every row, not
			' only the non-read-only ones.
			Dim item As New CacheItem(IsNotReadOnly _
			, PermissionTypeID _
			)
			'Set the stored proc
			item.ProcName = "usp_Permissions_GetPermissionType"
			'Set the root name
			item.RootName = "PermissionType"
			item.RootDisplayName = "PermissionType"
			'Set up the exception return value
			Dim exReturnValue As String = Nothing
			APSV.LastActivityDateTime = Now()
			Try
				'Clean up the cache - remove any timed out data
				For i As Integer = 1 To CacheItemList.Count
					Dim dataItem As CacheItem = Nothing
					If CacheItemList.TryTake(dataItem) AndAlso dataItem.ExpiryDateTime > Now() Then CacheItemList.Add(dataItem)
				Next
				'Get the current cache item - just the most recent
				For Each dataItem In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
					'If the maxrows flag is set, do not match the partial parameter values like normal
					If dataItem.IsMaxRows Then
						'Is there an exact match? If so, set the item to the data item
						If GeneralHelpers.ExactMatch(dataItem.IsNotReadOnly, IsNotReadOnly) _
						AndAlso GeneralHelpers.ExactMatch(dataItem.PermissionTypeID, PermissionTypeID) _
						Then
							' A capped entry may lack rows a looser request needs, so it is reused
							' only for exactly the same parameters.
							item = dataItem
							Exit For
						Else
							' Capped entries never reach the superset checks below.
							Continue For
						End If
					End If
					'Does the cache data check apply? Only do this for readonly data
					If dataItem.IsNotReadOnly AndAlso dataItem.IsNotReadOnly <> IsNotReadOnly Then Continue For
					'Is the number of parameters > 0 and all the values match?
					If dataItem.PermissionTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(dataItem.PermissionTypeID, PermissionTypeID) Then Continue For
					'If here, it is a match
					item = dataItem
					' Here the entry holds a superset of the request: fetched with IsNotReadOnly
					' False or equal, and with no ID or the same ID. A cached (False, Nothing)
					' entry serves a request of (True, 5), and ApplyLinq then narrows it.
					Exit For
				Next
				'If there is no master data (if we did not get a cache hit), then get new data
				If item.MasterData Is Nothing Then
					item.CacheItemID = Now().Ticks
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)
					item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetPermissionType)
					Dim sqlConnection As New Connection
					Dim sqlCommand As SqlClient.SqlCommand
					Dim sqlAdapter As New SqlClient.SqlDataAdapter
					Dim dataTable As New DataTable
					Dim sqlID As Long = Now().Ticks
					'See if there are pre-defined DB type SQL parameters - if so, try to set them
					item.Parameters = item.SQLParameters
					Try
						'Show the hour glass
						APSV.ShowDALHourGlass?.Invoke()
						If Not sqlConnection.OpenConn(_appDbCredentials.Server,_appDbCredentials.Database,_appDbCredentials.UserName,_appDbCredentials.Password) Then Throw New Exception(sqlConnection.ConnectionError)
						sqlCommand = New SqlClient.SqlCommand
						sqlCommand.Connection = sqlConnection.Conn
						sqlCommand.CommandType = CommandType.StoredProcedure
						sqlCommand.CommandTimeout = item.QueryTimeout
						sqlCommand.CommandText = item.ProcName
						' SQLParameters builds new parameter objects on every read, so these are
						' not the ones kept in item.Parameters; a SqlParameter can belong to only
						' one command.
						sqlCommand.Parameters.AddRange(item.SQLParameters.ToArray)
						sqlAdapter.SelectCommand = sqlCommand
						dataTable.BeginLoadData()
						sqlAdapter.Fill(dataTable)
						dataTable.EndLoadData()
						'Set the IsMaxRows flag to let the user know that this data is not complete
						Dim totalRows As Integer = dataTable.Rows.Count
						Dim maxRows as Integer? = item.MaxRows
						' A MaxRows of Nothing makes this comparison Nothing, treated as False, so
						' no cap applies. With 1200 rows and MaxRows 1000, the first 1000 are
						' kept.
						If totalRows > maxRows Then
							item.IsMaxRows = True
							'Use only the number of rows defined by the MaxRows parameter
							dataTable = (From row In dataTable Take maxRows).CopyToDataTable
						End If
						' Only a completed fill reaches the cache, so a cached entry always has
						' MasterData set.
						item.MasterData = dataTable
						'Add the cache item
						CacheItemList.Add(item)
						item.Finalise(exReturnValue, sqlID)
					Catch ex As SqlClient.SqlException
						item.Finalise(exReturnValue, sqlID, , , ex)
					Catch ex As Exception
						item.Finalise(exReturnValue, sqlID, , ex)
					Finally
						If sqlConnection IsNot Nothing Then sqlConnection.CloseConn()
						sqlConnection.Dispose()
						sqlAdapter.Dispose()
					End Try
					' A failed fetch returns unfiltered and without the max-rows notice.
					If Not item.Success Then Return item
				End If
				'If the current data set is MaxRows = True, let the user know by raising the APSV routine that handles it
				If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
				'Apply Linq filters
				Return item.ApplyLinq(IsNotReadOnly _
				, PermissionTypeID _
				)
			Finally
				' Runs on every return path, including cache hits where the hour glass was never
				' shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

	End Class

End Namespace

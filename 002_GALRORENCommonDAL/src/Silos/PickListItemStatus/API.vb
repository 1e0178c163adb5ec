Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Namespace Silos.PickListItemStatus

	''' <summary>
	''' Reads pick-list item statuses through a parameterless stored procedure and caches the result
	''' set until its ExpiryDateTime passes.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Properties"

		''' <summary>The collection of caches</summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		''' <summary>The name of the cache.  this MUST correspond to the data source collection name below</summary>
		Friend Property CacheName() As String = "PickListItemStatus"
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
				' True only when exactly one entry has this ID.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>WORK HORSE</summary>
		Public Function [Get]() As CacheItem
			Dim item As New CacheItem
			'Set the stored proc
			item.ProcName = "usp_GetPickListItemStatus"
			'Set the root name
			item.RootName = "PickListItemStatus"
			item.RootDisplayName = "PickListItemStatus"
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
					' With no parameters any unexpired entry matches, so the one expiring last is
					' used.
					item = dataItem
					Exit For
				Next
				'If there is no master data (if we did not get a cache hit), then get new data
				If item.MasterData Is Nothing Then
					item.CacheItemID = Now().Ticks
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickListItemStatus)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickListItemStatus)
					item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickListItemStatus)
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
						' The list is always empty, so the procedure is called with no arguments.
						sqlCommand.Parameters.AddRange(item.SQLParameters.ToArray)
						sqlAdapter.SelectCommand = sqlCommand
						dataTable.BeginLoadData()
						sqlAdapter.Fill(dataTable)
						dataTable.EndLoadData()
						'Set the IsMaxRows flag to let the user know that this data is not complete
						Dim totalRows As Integer = dataTable.Rows.Count
						Dim maxRows as Integer? = item.MaxRows
						' A MaxRows of Nothing makes this comparison Nothing, treated as False, so
						' no cap applies; otherwise 300 rows with MaxRows 250 keeps the first 250.
						If totalRows > maxRows Then
							item.IsMaxRows = True
							'Use only the number of rows defined by the MaxRows parameter
							dataTable = (From row In dataTable Take maxRows).CopyToDataTable
						End If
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
					' A failed fetch skips the max-rows notice.
					If Not item.Success Then Return item
				End If
				'If the current data set is MaxRows = True, let the user know by raising the APSV routine that handles it
				If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
				' This is the cached item itself, not a copy, so changes to its MasterData change
				' the cache for later callers.
				Return item
			Finally
				' Runs on every return path, including cache hits where the hour glass was never
				' shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

	End Class

End Namespace

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.ClientInvoiceLine_PalletStorage
''' <summary>
''' Reads pallet storage invoice lines through a stored procedure and caches each result per
''' ClientInvoiceID until its expiry time.
''' </summary>
Public Class API

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Caching Objects"

	Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientInvoiceLine_PalletStorage"

#End Region

#Region "Cache Maintenance"

	''' <summary>
	''' True only when exactly one cached entry has this id.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
		End Get
	End Property

	Public Function [Get](
		Optional ClientInvoiceID As Integer? = Nothing
	) As CacheItem

		Dim ci As New CacheItem(ClientInvoiceID)
		With ci
			.ProcName = "usp_GetClientInvoiceLine_PalletStorage"
			.RootName = "ClientInvoiceLine_PalletStorage"
			.RootDisplayName = "ClientInvoiceLine_PalletStorage"
		End With

		Dim ErrorMessage As String = Nothing

		'record the activity
		APSV.LastActivityDateTime = Date.Now

		Try

			'Remove expired items from the cache
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim item As CacheItem = Nothing
				If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
			Next

			'Get the most recent cache item that has not expired
			For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(cacheEntry) cacheEntry.ExpiryDateTime)
				' The first entry, taken in order of latest expiry, whose ClientInvoiceID passes
				' ExactMatch is reused without querying.
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
						ci = item
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
						ci = item
						Exit For
					End If
				End If
			Next

			'If no cache exists, then create it
			If ci.MasterData Is Nothing Then

				' Ticks are 100-nanosecond units, so entries created within the same tick share an
				' id.
				ci.CacheItemID = Date.Now.Ticks
				ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_PalletStorage)
				ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_PalletStorage)
				ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_PalletStorage)

				Dim cn As New Connection
				Dim cmd As SqlClient.SqlCommand
				Dim da As New SqlClient.SqlDataAdapter
				Dim dt As New DataTable
				Dim Started As Long = Date.Now.Ticks

				' SQLParameters builds new objects on each read, so the command gets its own set.
				' One SqlParameter cannot belong to two parameter collections.
				ci.Parameters = ci.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()

					'open the connection
					If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(cn.ConnectionError)
					End If

					'switch ADONET to SQLClient if supporting non-SQL server based data
					cmd = New SqlClient.SqlCommand With {
						.Connection = cn.Conn,
						.CommandType = System.Data.CommandType.StoredProcedure,
						.CommandTimeout = ci.QueryTimeout,
						.CommandText = ci.ProcName
					}

					'add parameters to the command using the SQLParameters property in the cacheitem
					cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

					'put the data into the dataset
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					'Set the maxrows flag
					If dt.Rows.Count > ci.MaxRows Then
						' Example: 1,200 rows with MaxRows at 1,000 keeps the first 1,000 rows.
						' Exactly 1,000 rows leaves the flag False.
						ci.IsMaxRows = True
						dt = dt.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
					End If

					'cache the masterdata
					ci.MasterData = dt

					'no check is needed as this should never fail - so something is seriously wrong if it goes wrong
					Me.CacheItemList.Add(ci)

					ci.Finalise(ErrorMessage, Started, Nothing, Nothing, Nothing, False)

				Catch ex1 As SqlClient.SqlException
					' SqlException is caught before Exception and passed as the fifth argument.
					' Other exceptions go in the fourth.
					ci.Finalise(ErrorMessage, Started, Nothing, Nothing, ex1, False)
				Catch ex2 As Exception
					ci.Finalise(ErrorMessage, Started, Nothing, ex2, Nothing, False)
				Finally
					'close the connection
					If cn IsNot Nothing Then
						cn.CloseConn()
					End If
					cn.Dispose()
					da.Dispose()
				End Try

				' Returning here skips the max-rows handler.
				If Not ci.Success Then Return ci

			End If

			If ci.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(ci)
			End If

			Return ci
		Finally
			' Runs on every path, including cache hits where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class
End Namespace

' Gets the cost-plus-transport invoice lines for an invoice, serving a cached result when one
' matches. Get first removes expired items. It then looks for an item whose invoice id matches
' exactly. On a miss it runs the procedure, caps the rows at the configured maximum and caches the
' table. A failed fetch returns at once and is not cached. A result flagged as capped, from cache
' or fresh, is passed to APSV.HandleDALIsMaxRows before returning.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_CostPlusTransport

Public Class API
Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ClientInvoiceLine_CostPlusTransport"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

			Dim result As New CacheItem(ClientInvoiceID) With {.ProcName = "usp_GetClientInvoiceLine_CostPlusTransport", .RootName = "ClientInvoiceLine_CostPlusTransport", .RootDisplayName = "ClientInvoiceLine_CostPlusTransport"}

			Dim callingAppName As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				'# remove overnight expired results
				If CacheItemList.Any(Function(item) item.ExpiryDateTime <= DateTime.Now) Then
					' Count is read once, so each item is taken once from the front and only live
					' ones are added back, e.g. three items with one expired give three takes and
					' two re-adds.
					For i As Integer = 1 To CacheItemList.Count
						Dim _item As CacheItem = Nothing
						If CacheItemList.TryTake(_item) AndAlso _item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(_item)
					Next
				End If

				' Latest expiry first, so when several items match, the newest one is served.
				For Each _item As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' Capped and full results are matched by the same id test.
					If _item.IsMaxRows Then

						If GeneralHelpers.ExactMatch(_item.ClientInvoiceID, ClientInvoiceID) Then
							result = _item
							Exit For
						End If

					Else

						If GeneralHelpers.ExactMatch(_item.ClientInvoiceID, ClientInvoiceID) Then
							result = _item
							Exit For
						End If

					End If

				Next

				' Every cached item has a table set before it is added, so only a miss reaches the
				' database.
				If result.MasterData Is Nothing Then

					' The call's start ticks serve as the new item's id.
					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_CostPlusTransport)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_CostPlusTransport)
					result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_CostPlusTransport)

					Dim dc = New Framework.Connection
					Dim cmd As SqlClient.SqlCommand
					Dim adapter = New SqlClient.SqlDataAdapter
					Dim table As New DataTable
					Dim callTicks As Long = DateTime.Now.Ticks

					' The stored parameters are kept for the result, while the command gets a
					' freshly built set below.
					result.Parameters = result.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						'# open a new db connection for this request
						If Not dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(dc.ConnectionError)
						End If

						cmd = New SqlClient.SqlCommand
						'# create the command object
						cmd.Connection = dc.Conn
						cmd.CommandType = CommandType.StoredProcedure
						cmd.CommandTimeout = result.QueryTimeout
						cmd.CommandText = result.ProcName

						'# add the parameters for this sproc (parameter objects get consumed [orphaned] so we have to re-create them every call)
						cmd.Parameters.AddRange(result.SQLParameters.ToArray)

						adapter.SelectCommand = cmd

						With table
							.BeginLoadData()

							adapter.Fill(table)

							.EndLoadData()
						End With

						'# is max rows
						Dim rowCount As Integer = table.Rows.Count

						' E.g. with MaxRows 500 and 620 rows, only the first 500 are kept and the
						' result is flagged.
						If rowCount > result.MaxRows Then

							result.IsMaxRows = True
							table = table.AsEnumerable.Take(result.MaxRows).CopyToDataTable

						End If

						result.MasterData = table

						' Added only after the fill succeeded, so errors never enter the cache.
						CacheItemList.Add(result)

						result.Finalise(callingAppName, callTicks, Nothing, Nothing, Nothing, False)

					Catch sqlEx As SqlClient.SqlException

						result.Finalise(callingAppName, callTicks, Nothing, Nothing, sqlEx, False)

					Catch ex As Exception

						result.Finalise(callingAppName, callTicks, Nothing, ex, Nothing, False)

					Finally

						'# close the connection
						If Not dc Is Nothing Then
							dc.CloseConn()
						End If
						dc.Dispose()
						adapter.Dispose()

					End Try

					' A failed fetch returns here, skipping the max-rows hook.
					If Not result.Success Then Return result

				End If

				' This also fires for cache hits, since the flag is stored on the cached item.
				If result.IsMaxRows Then
				 APSV.HandleDALIsMaxRows?.Invoke(result)
				End If

				Return result
			Finally
				' The hourglass is shown only on a miss but hidden on every call.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function


	End Class

End Namespace

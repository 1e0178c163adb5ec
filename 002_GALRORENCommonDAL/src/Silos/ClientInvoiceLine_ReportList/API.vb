' Fetches the client invoice line report list for an optional processed date, keeping results in
' an in-memory cache per API instance. Get first drops expired items. It then reuses a cached item
' whose ProcessedDate matches exactly, checking the latest expiry first. Otherwise it runs
' usp_GetClientInvoiceLine_ReportList, truncates the rows to the configured maximum and caches the
' table. Failures are reported through the returned item's Finalise result instead of being
' thrown.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.ClientInvoiceLine_ReportList
	Public Class API

#Region " Variables "

		Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ClientInvoiceLine_ReportList"

		Public ReadOnly Property CacheExists(id As Int64) As Boolean
			Get
				Dim cacheItem = CacheItemList.Where(Function(item) item.CacheItemID = id)
				Return cacheItem.Count = 1
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region " Methods "

		Public Function [Get](Optional ProcessedDate As Date? = Nothing) As CacheItem
			Dim result = New CacheItem(ProcessedDate) With {
				.ProcName = "usp_GetClientInvoiceLine_ReportList",
				.RootName = "ClientInvoiceLine_ReportList", .RootDisplayName = "ClientInvoiceLine_ReportList"
			}
			Dim ErrorMessage As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				' The upper bound is read once, so each item present at the start is taken once
				' and only unexpired ones are re-added; with three items and one expired, the loop
				' runs three times and two remain.
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				' Both branches keep the first item whose ProcessedDate exactly matches the
				' request, checking the latest expiry first.
				For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
					If item.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(item.ProcessedDate, ProcessedDate) Then Continue For
						result = item
						Exit For
					Else
						If Not GeneralHelpers.ExactMatch(item.ProcessedDate, ProcessedDate) Then Continue For
						result = item
						Exit For
					End If
				Next

				' A fresh item has no MasterData, so reaching this means no cached item matched.
				If result.MasterData Is Nothing Then
					result.CacheItemID = DateTime.Now.Ticks

					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ReportList)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ReportList)
					result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ReportList)

					Dim conn As New Connection
					Dim cmd As SqlClient.SqlCommand, sda As New SqlClient.SqlDataAdapter, dt As New DataTable

					Dim StartTime As Int64 = DateTime.Now.Ticks

					result.Parameters = result.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = result.QueryTimeout,
							.CommandText = result.ProcName
						}

						cmd.Parameters.AddRange(result.SQLParameters.ToArray)

						sda.SelectCommand = cmd

						dt.BeginLoadData()
						sda.Fill(dt)
						dt.EndLoadData()

						Dim rowCount = dt.Rows.Count

						' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
						' first 500 rows are kept.
						If result.MaxRows.HasValue AndAlso rowCount > result.MaxRows Then
							result.IsMaxRows = True
							dt = (From row In dt).Take(result.MaxRows.Value).CopyToDataTable
						End If

						result.MasterData = dt

						' The item is cached only after a successful fill; on failure it is
						' returned uncached.
						CacheItemList.Add(result)

						result.Finalise(ErrorMessage, StartTime, Nothing, Nothing, Nothing, False)
					Catch ex As SqlClient.SqlException
						result.Finalise(ErrorMessage, StartTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						result.Finalise(ErrorMessage, StartTime, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						sda.Dispose()
					End Try

					' Failed loads return here, skipping the max-rows callback.
					If Not result.Success Then Return result
				End If

				' Cache hits and fresh loads both raise the callback when their data was
				' truncated.
				If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

				Return result
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

#Region " Classes "

#End Region

	End Class
End Namespace

' Returns the pending report file list, served from an in-memory cache while an unexpired entry
' exists and otherwise loaded by a parameterless stored procedure. Get first drops expired
' entries, then takes the cached entry with the latest expiry. Only when none is found does it
' query the database, trim the rows to the configured maximum and add the new entry to
' CacheItemList. Failed loads are returned without being cached, and the other silos clear this
' cache after their saves or refresh.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_Pending

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ReportFile_Pending"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region " Get "
		Public Function [Get]() As CacheItem
			Dim result As New CacheItem With {
				.ProcName = "usp_GetReportFile_Pending",
				.RootName = "ReportFile_Pending",
				.RootDisplayName = "ReportFile_Pending"
			}
			Dim exceptionEx As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try

				' Takes each item once, by the count at loop start, and puts it back only if it
				' has not yet expired, so expired entries fall out of the collection.
				For i As Integer = 1 To CacheItemList.Count
					Dim expiredItem As CacheItem = Nothing
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
				Next

				For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					result = cachedItem
					Exit For
				Next

				' A fresh CacheItem has no MasterData, while cached entries always have it,
				' because an entry is added only after MasterData is set.
				If result.MasterData Is Nothing Then
					result.CacheItemID = DateTime.Now.Ticks
					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetReportFile_Pending)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetReportFile_Pending)
					result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetReportFile_Pending)

					Using conn As New Connection
						Dim comm As SqlCommand
						Dim da As New SqlDataAdapter
						Dim data As New DataTable
						Dim commStartTicks As Long = DateTime.Now.Ticks

						'set procedure parameters to cache request object parameters
						result.Parameters = result.SQLParameters

						Try

							APSV.ShowDALHourGlass?.Invoke()
							If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
								Throw New Exception(conn.ConnectionError)
							End If
							comm = New SqlCommand With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = result.QueryTimeout,
								.CommandText = result.ProcName
							}
							comm.Parameters.AddRange(result.SQLParameters.ToArray)
							da.SelectCommand = comm
							data.BeginLoadData()
							da.Fill(data)
							data.EndLoadData()

							Dim resultCount As Integer = data.Rows.Count
							' For example, with MaxRows 500 and 620 rows returned, the first 500
							' rows are kept and IsMaxRows is set; if MaxRows has no value the
							' comparison is not true and nothing is cut.
							If resultCount > result.MaxRows Then
								result.IsMaxRows = True
								data = data.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
							End If
							result.MasterData = data

							CacheItemList.Add(result)
							result.Finalise(exceptionEx, commStartTicks)

						Catch sqlEx As SqlException
							result.Finalise(exceptionEx, commStartTicks, , , sqlEx)
						Catch ex As Exception
							result.Finalise(exceptionEx, commStartTicks, , ex)
						Finally
							conn.CloseConn()
							da.Dispose()
						End Try
					End Using

					' A failed load returns here, which skips the max-rows callback.
					If result.Success = False Then
						Return result
					End If
				End If

				If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

				Return result
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region

	End Class

End Namespace

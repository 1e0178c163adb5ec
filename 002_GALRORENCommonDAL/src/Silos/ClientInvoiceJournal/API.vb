' Loads an invoice's journal entries through a stored procedure and keeps each result in an
' in-memory cache held by the API instance. Each Get first drops expired items, then reuses the
' newest cached item for the same invoice. Only on a miss does it query the database. A fetched
' result is cut to the configured row limit before caching, and the max-rows handler is called
' whenever the returned item is truncated. The hourglass callback is hidden on every exit path.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceJournal
Public Class API
	Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
	Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientInvoiceJournal"
	''' <summary>
	''' True only when exactly one cached item has this ID; both zero and duplicate matches give
	''' False.
	''' </summary>
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
	''' <summary>
	''' Nothing passes a null ClientInvoiceID to the procedure, and that null request is cached
	''' separately from any specific invoice.
	''' </summary>
	Public Function [Get](
					Optional ByVal ClientInvoiceID As Integer? = Nothing
				) As CacheItem

		Dim _DesiredCache = New CacheItem(ClientInvoiceID)
		With _DesiredCache
			.ProcName = "usp_GetClientInvoiceJournal"
			.RootName = "ClientInvoiceJournal"
			.RootDisplayName = "ClientInvoiceJournal"
		End With
		Dim _errNumber As String = Nothing
		APSV.LastActivityDateTime = DateTime.Now
		Try
			Dim _taken As CacheItem = Nothing
			' Loops Count times, taking each item once from the front and re-adding it only if
			' unexpired, so one pass removes every expired item.
			For _n As Integer = 1 To CacheItemList.Count
				If CacheItemList.TryTake(_taken) AndAlso _taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(_taken)
			Next
			' Newest expiry first, so the most recently fetched matching item wins if more than
			' one exists.
			For Each _Cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				If _Cached.IsMaxRows Then
					If ExactMatch(_Cached.ClientInvoiceID, ClientInvoiceID) Then
						_DesiredCache = _Cached
						Exit For
					Else
						Continue For
					End If
				Else
					If ExactMatch(_Cached.ClientInvoiceID, ClientInvoiceID) Then
						_DesiredCache = _Cached
						Exit For
					End If
				End If
			Next

			' A miss leaves MasterData Nothing, so only a miss reaches the database.
			If _DesiredCache.MasterData Is Nothing Then
				' The current time in ticks serves as a practically unique ID for the new cache
				' entry.
				_DesiredCache.CacheItemID = Date.Now.Ticks
				_DesiredCache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceJournal)
				_DesiredCache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceJournal)
				_DesiredCache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceJournal)
				Dim _Conn As New GALROREN.Common.DAL.Framework.Connection
				Dim _Cmd As SqlCommand
				Dim _DataAdapter As New SqlDataAdapter
				Dim _dt As New DataTable
				Dim _processStartTime = DateTime.Now.Ticks
				_DesiredCache.Parameters = _DesiredCache.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not _Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(_Conn.ConnectionError)
					_Cmd = New SqlCommand With {.Connection = _Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _DesiredCache.QueryTimeout, .CommandText = _DesiredCache.ProcName}
					_Cmd.Parameters.AddRange(_DesiredCache.SQLParameters.ToArray)
					_DataAdapter.SelectCommand = _Cmd
					_dt.BeginLoadData()
					_DataAdapter.Fill(_dt)
					_dt.EndLoadData()
					Dim _fetchCount = _dt.Rows.Count
					' With MaxRows 500 and 750 rows returned, only the first 500 are kept and
					' IsMaxRows is set, which triggers the handler below.
					If _fetchCount > _DesiredCache.MaxRows Then
						_DesiredCache.IsMaxRows = True
						_dt = _dt.AsEnumerable.Take(_DesiredCache.MaxRows).CopyToDataTable
					End If
					_DesiredCache.MasterData = _dt
					' Added only after a successful fill; if the query fails the item is not
					' cached, so the next call queries again.
					CacheItemList.Add(_DesiredCache)
					_DesiredCache.Finalise(_errNumber, _processStartTime)
				Catch ex As SqlException
					_DesiredCache.Finalise(_errNumber, _processStartTime, , , ex)
				Catch ex As Exception
					_DesiredCache.Finalise(_errNumber, _processStartTime, , ex)
				Finally
					_Conn?.CloseConn()
					_Conn.Dispose()
					_DataAdapter.Dispose()
				End Try

				' A failed fetch returns without calling the max-rows handler, leaving the outcome
				' in Success.
				If Not _DesiredCache.Success Then Return _DesiredCache
			End If
			If _DesiredCache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(_DesiredCache)
			Return _DesiredCache
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
End Namespace

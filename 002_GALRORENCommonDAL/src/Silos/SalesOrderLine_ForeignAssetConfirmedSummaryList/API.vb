' Serves the confirmed foreign-asset summary list through an in-memory cache held by each API
' instance. Get drops expired items and looks for a cached result that covers the requested
' filters. Only when none fits does it run the stored procedure, truncate to the configured row
' limit and add the new item to CacheItemList. Either way the result goes through the item's
' ApplyLinq with the caller's arguments, and APSV's hide-hourglass callback runs on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' BlockingCollection lets TryTake and Add be called from several threads without extra
		''' locking.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "SalesOrderLine_ForeignAssetConfirmedSummaryList"

		Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID; new IDs are taken from
				' DateTime.Now.Ticks.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
		 Optional ByVal OriginatorClientID As Nullable(Of Integer) = Nothing,
		 Optional ByVal HasOriginatorEmailNotSent As Boolean = False,
		 Optional ByVal HasActiveForeignAssetRecipient As Boolean = False
		) As CacheItem

			Dim ci As New CacheItem(
			OriginatorClientID,
			HasOriginatorEmailNotSent,
			HasActiveForeignAssetRecipient
			)

			ci.ProcName = "usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList"
			ci.RootName = "SalesOrderLine_ForeignAssetConfirmedSummaryList"
			ci.RootDisplayName = "SalesOrderLine_ForeignAssetConfirmedSummaryList"
			Dim errMsg As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now
			Try

				' purge expired cache items....
				For i As Integer = 1 To CacheItemList.Count
					Dim expiredItem As CacheItem = Nothing
					' Each pass removes one item and puts it back only if it has not expired, so
					' after Count passes the expired items are gone. Count is measured once when
					' the loop starts, and the order of items is not kept.
					If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
				Next

				' try to retrieve cache...
				For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

					' A truncated item holds only the first MaxRows rows, so it is reused only for
					' exactly the same filters; narrowing it further could miss rows that were cut
					' off.
					If cachedItem.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) OrElse
						  Not GeneralHelpers.ExactMatch(cachedItem.HasOriginatorEmailNotSent, HasOriginatorEmailNotSent) OrElse
						  Not GeneralHelpers.ExactMatch(cachedItem.HasActiveForeignAssetRecipient, HasActiveForeignAssetRecipient) Then Continue For
						ci = cachedItem
						Exit For
					ElseIf (cachedItem.OriginatorClientID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID)) _
					 AndAlso (Not cachedItem.HasOriginatorEmailNotSent OrElse cachedItem.HasOriginatorEmailNotSent = HasOriginatorEmailNotSent) _
					  AndAlso (Not cachedItem.HasActiveForeignAssetRecipient OrElse cachedItem.HasActiveForeignAssetRecipient = HasActiveForeignAssetRecipient) Then
						' A full item is reused when it is at least as broad as the request. For
						' example, one cached with OriginatorClientID Nothing and both flags False
						' covers a request for client 7 with HasOriginatorEmailNotSent True, and
						' ApplyLinq narrows it afterwards.
						ci = cachedItem
						Exit For
					End If

				Next
				' if cache is not found/available...
				If ci.MasterData Is Nothing Then

					' construct new cache item...
					ci.CacheItemID = DateTime.Now.Ticks
					' Timeout, expiry and row limit are read per procedure from APSV.DataLayer.
					ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList)
					ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList)
					ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedSummaryList)

					Dim conn As New Framework.Connection
					Dim comm As SqlCommand
					Dim adapter As New SqlDataAdapter
					Dim dt As New DataTable
					Dim recordID As Long = DateTime.Now.Ticks
					ci.Parameters = ci.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						' A failed open throws with the connection's error text, and the catch
						' below passes it to Finalise.
						If Not conn.OpenConn(_appDbCredentials.Server,
						  _appDbCredentials.Database, _appDbCredentials.UserName,
						  _appDbCredentials.Password) Then

							Throw New Exception(conn.ConnectionError)

						End If

						comm = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = ci.QueryTimeout,
							.CommandText = ci.ProcName
						}

						comm.Parameters.AddRange(ci.SQLParameters.ToArray)

						adapter.SelectCommand = comm
						dt.BeginLoadData()
						adapter.Fill(dt)
						dt.EndLoadData()

						' With MaxRows 500 and 620 rows returned, the first 500 are kept and
						' IsMaxRows is set, so later calls reuse this item only on an exact filter
						' match.
						If dt.Rows.Count > ci.MaxRows Then
							ci.IsMaxRows = True
							dt = (From row In dt Take ci.MaxRows).CopyToDataTable
						End If

						ci.MasterData = dt
						' The item is added to the cache before Finalise runs.
						CacheItemList.Add(ci)
						ci.Finalise(errMsg, recordID, Nothing, Nothing, Nothing, False)

					Catch sqlEx As SqlException
						ci.Finalise(errMsg, recordID, Nothing, Nothing, sqlEx, False)
					Catch ex As Exception
						ci.Finalise(errMsg, recordID, Nothing, ex, Nothing, False)
					Finally
						If conn IsNot Nothing Then conn.CloseConn()
						conn.Dispose()
						adapter.Dispose()
					End Try

					' On failure the unfiltered item is returned directly, so the caller sees its
					' Success and error state.
					If Not ci.Success Then
						Return ci
					End If
				End If

				If ci.IsMaxRows Then
					' Runs for cached and freshly fetched truncated items alike.
					APSV.HandleDALIsMaxRows?.Invoke(ci)
				End If

				Return ci.ApplyLinq(
				OriginatorClientID,
				HasOriginatorEmailNotSent,
				HasActiveForeignAssetRecipient
				)
			Finally
				' Runs on every exit, including the early return after a failed fetch.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry
	End Class

End Namespace

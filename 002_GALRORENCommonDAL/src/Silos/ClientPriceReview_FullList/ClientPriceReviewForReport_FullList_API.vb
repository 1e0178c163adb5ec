' Fetches the full client price review list, filtered by last-review and next-due date ranges,
' client and status, and caches the results as the single-item API does. Get purges expired
' entries, reuses a matching cached item, or else runs the list procedure, trims the rows to
' MaxRows and caches them. Every successful result, cached or fresh, is passed through ApplyLinq
' with the requested ClientID before it is returned. This cache is cleared by the
' ClientPriceReview CacheExpiry after saves and deletes; the CacheExpiry class here has no
' members.
#Region " Imports "

Imports GALROREN.Common.DAL.Framework.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Imports Microsoft.Data.SqlClient

#End Region

Namespace Silos.ClientPriceReview_FullList

Public Class API

#Region " Constructors "

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region " Properties "

	''' <summary>
	''' Shared cache of list results, cleared from the single-item API through
	''' ApSv.DataLayer.ClientPriceReview_FullList.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "ClientPriceReview_FullList"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return _
				CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
		End Get
	End Property

#End Region

#Region " Get "

	Public Function [Get](Optional LastPriceReviewFromDate As Date? = Nothing, Optional LastPriceReviewToDate As Date? = Nothing, Optional NextPriceReviewDueFromDate As Date? = Nothing, Optional NextPriceReviewDueToDate As Date? = Nothing, Optional ClientID As Integer? = Nothing, Optional FilterClientPriceReviewStatusID As Integer? = Nothing) As CacheItem

		' The new item holds all six filter values, so it can serve as the lookup key and later
		' build the procedure parameters.
		Dim result As New CacheItem(LastPriceReviewFromDate, LastPriceReviewToDate, NextPriceReviewDueFromDate, NextPriceReviewDueToDate, ClientID, FilterClientPriceReviewStatusID)

		result.ProcName = "usp_GetClientPriceReview_FullList"
		result.RootName = "ClientPriceReview_FullList"
		result.RootDisplayName = "ClientPriceReview_FullList"

		Dim ExceptionGUID As String = Nothing

		ApSv.LastActivityDateTime = Date.Now

		Try

			' Loops as many times as the count read at the start; each taken item goes back only
			' if it expires after the current time. With 3 items and one expired, 2 are re-added.
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			'Only bring back the cached item if correct root data set (and maxrows value) has come back
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

				' A capped item is reused only when all six filters match exactly.
				If item.IsMaxRows Then
					If (ExactMatch(item.LastPriceReviewFromDate, LastPriceReviewFromDate)) AndAlso (ExactMatch(item.LastPriceReviewToDate, LastPriceReviewToDate)) AndAlso (ExactMatch(item.NextPriceReviewDueFromDate, NextPriceReviewDueFromDate)) AndAlso (ExactMatch(item.NextPriceReviewDueToDate, NextPriceReviewDueToDate)) AndAlso (ExactMatch(item.ClientID, ClientID)) AndAlso (ExactMatch(item.FilterClientPriceReviewStatusID, FilterClientPriceReviewStatusID)) Then
						result = item
						Exit For
					End If
				Else
					' An uncapped item needs matching dates and status, but one cached without a
					' ClientID also serves a request for any client. For example, a cached item
					' with ClientID Nothing matches a request for client 42.
					If (ExactMatch(item.LastPriceReviewFromDate, LastPriceReviewFromDate)) AndAlso (ExactMatch(item.LastPriceReviewToDate, LastPriceReviewToDate)) AndAlso (ExactMatch(item.NextPriceReviewDueFromDate, NextPriceReviewDueFromDate)) AndAlso (ExactMatch(item.NextPriceReviewDueToDate, NextPriceReviewDueToDate)) Then
						If Not item.ClientID.HasValue OrElse ExactMatch(item.ClientID, ClientID) Then
							If (ExactMatch(item.FilterClientPriceReviewStatusID, FilterClientPriceReviewStatusID)) Then
								result = item
								Exit For
							End If
						End If
					End If
				End If
			Next

			'If we didn't get a valid item out of the cache, get the item via the DAL
			If result.MasterData Is Nothing Then

				result.CacheItemID = Date.Now.Ticks

				result.QueryTimeout = ApSv.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceReview_FullList)
				result.CacheExpiryMins = ApSv.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceReview_FullList)
				result.MaxRows = ApSv.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceReview_FullList)

				Dim cnDB As New GALROREN.Common.DAL.Framework.Connection()
				Dim adpt As New SqlDataAdapter()
				Dim dt As New DataTable
				Dim t1 As Long = Date.Now.Ticks

				' SQLParameters is read again for the command, so the stored list and the command
				' hold separate parameter objects.
				result.Parameters = result.SQLParameters

				Try
					ApSv.ShowDALHourGlass?.Invoke()

					If (cnDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then Throw New Exception(cnDB.ConnectionError)

					Dim cmd As New SqlCommand With {
						.Connection = cnDB.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = result.QueryTimeout,
						.CommandText = result.ProcName
					}

					cmd.Parameters.AddRange(result.SQLParameters.ToArray())

					adpt.SelectCommand = cmd

					dt.BeginLoadData()
					adpt.Fill(dt)
					dt.EndLoadData()

					Dim intRowCount As Integer = dt.Rows.Count

					' Rows beyond MaxRows are dropped and IsMaxRows is set, which later limits
					' reuse to exact filter matches.
					If (intRowCount > result.MaxRows) Then
						result.IsMaxRows = True
						dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
					End If

					result.MasterData = dt

					' Cached before ApplyLinq runs, so the stored item keeps the full procedure
					' result.
					CacheItemList.Add(result)

					result.Finalise(ExceptionGUID, t1)

				Catch ex_sql As SqlException
					result.Finalise(ExceptionGUID, t1, Nothing, Nothing, ex_sql)
				Catch ex_gen As Exception
					result.Finalise(ExceptionGUID, t1, Nothing, ex_gen)
				Finally

					If (cnDB IsNot Nothing) Then cnDB.CloseConn()
					cnDB.Dispose()
					adpt.Dispose()

				End Try

				' Failures are returned without ApplyLinq or the max-rows handler.
				If result.Success = False Then Return result

			End If

			If result.IsMaxRows Then ApSv.HandleDALIsMaxRows?.Invoke(result)

			' The requested ClientID goes to ApplyLinq, and its return value, not the cached item
			' itself, is what the caller receives.
			Return result.ApplyLinq(ClientID)
		Finally
			' Runs on every exit, including cache hits.
			ApSv.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class

Public Class CacheExpiry

End Class

End Namespace

' Reads, saves and deletes client price review records through stored procedures, and keeps read
' results in an in-memory cache. Get first purges expired cache entries and reuses a cached item
' whose id matches. Otherwise it opens a connection with the stored credentials, fills a
' DataTable, trims it to MaxRows and adds the item to the shared CacheItemList. Save and Delete
' run their procedure and then, whether or not it worked, use CacheExpiry to clear this cache and
' the two list caches. Errors are caught and handed to Finalise on the result instead of being
' thrown.
#Region " Imports "

Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Imports Microsoft.Data.SqlClient

#End Region

Namespace Silos.ClientPriceReview

Public Class API


#Region " Constructors "

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region


#Region " Fields "

	''' <summary>
	''' Credentials used for every connection opened by Get, Save and Delete.
	''' </summary>
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Properties "

	''' <summary>
	''' Shared cache of fetched items, read and drained by Get and cleared by CacheExpiry through
	''' ApSv.DataLayer.ClientPriceReview.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "ClientPriceReview"

	''' <summary>
	''' True only when exactly one cached item carries this CacheItemID; as the default property it
	''' can be read as api(id).
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
		Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
		End Get
	End Property

#End Region

#Region " Get "

	Public Function [Get](Optional ClientPriceReviewID As Integer? = Nothing) As CacheItem

		' Starts as a lookup key holding only the requested id; its MasterData stays Nothing
		' unless a cached item replaces it, and that is the cache-miss test below.
		Dim result As New CacheItem(ClientPriceReviewID)

		result.ProcName = "usp_GetClientPriceReview"
		result.RootName = "ClientPriceReview"
		result.RootDisplayName = "ClientPriceReview"

		Dim ExceptionGUID As String = Nothing

		ApSv.LastActivityDateTime = Date.Now

		Try

			' Drains the whole collection and re-adds only unexpired items; an item expiring
			' exactly at purgeTime is dropped because the test is <=.
			Dim purgeTime As Date = Date.Now
			Dim keptItems As New List(Of CacheItem)
			Dim takenItem As CacheItem = Nothing
			While CacheItemList.TryTake(takenItem)
				If takenItem.ExpiryDateTime <= purgeTime Then Continue While
				keptItems.Add(takenItem)
			End While
			For Each item In keptItems
				CacheItemList.Add(item)
			Next

			'Only bring back the cached item if correct root data set (and maxrows value) has come back
			For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

				' Items are tried from the latest expiry down; in both branches an item is reused
				' when ExactMatch holds for its ClientPriceReviewID.
				If item.IsMaxRows Then
					If (ExactMatch(item.ClientPriceReviewID, ClientPriceReviewID)) Then
						result = item
						Exit For
					End If
				Else
					If (ExactMatch(item.ClientPriceReviewID, ClientPriceReviewID)) Then
						result = item
						Exit For
					End If
				End If
			Next

			'If we didn't get a valid item out of the cache, get the item via the DAL
			If result.MasterData Is Nothing Then

				' Ticks of the fetch time become the item's id, which CacheExists can look up
				' later.
				result.CacheItemID = Date.Now.Ticks

				' Timeout, cache lifetime and row cap are all looked up per procedure from the
				' data layer.
				result.QueryTimeout = ApSv.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetClientPriceReview)
				result.CacheExpiryMins = ApSv.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetClientPriceReview)
				result.MaxRows = ApSv.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetClientPriceReview)

				Dim cnDB As New GALROREN.Common.DAL.Framework.Connection()
				Dim adpt As New SqlDataAdapter()
				Dim dt As New DataTable
				Dim t1 As Long = Date.Now.Ticks

				' SQLParameters builds new SqlParameter objects on each read, so the list kept in
				' Parameters and the one added to the command are separate; a SqlParameter can
				' belong to only one command's collection.
				result.Parameters = result.SQLParameters

				Try
					ApSv.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception carrying the connection error, which the
					' generic catch passes to Finalise.
					If (cnDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then Throw New Exception(cnDB.ConnectionError)

					Dim cmd As New SqlCommand With {
						.Connection = cnDB.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = result.QueryTimeout,
						.CommandText = result.ProcName
					}

					cmd.Parameters.AddRange(result.SQLParameters.ToArray())

					adpt.SelectCommand = cmd

					' BeginLoadData suspends notifications and constraint checks while Fill loads
					' rows, and EndLoadData restores them.
					dt.BeginLoadData()
					adpt.Fill(dt)
					dt.EndLoadData()

					Dim intRowCount As Integer = dt.Rows.Count

					' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
					' first 500 rows are kept.
					If (intRowCount > result.MaxRows) Then
						result.IsMaxRows = True
						dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
					End If

					result.MasterData = dt

					' Only an item whose fill completed is cached; a failed query never enters
					' CacheItemList.
					CacheItemList.Add(result)

					result.Finalise(ExceptionGUID, t1)

				Catch ex_sql As SqlException
					' SqlException goes in the fifth argument of Finalise, and any other exception
					' goes in the fourth.
					result.Finalise(ExceptionGUID, t1, Nothing, Nothing, ex_sql)
				Catch ex_gen As Exception
					result.Finalise(ExceptionGUID, t1, Nothing, ex_gen)
				Finally

					' Runs on success and on failure, so the connection and adapter are released
					' in both cases.
					If (cnDB IsNot Nothing) Then cnDB.CloseConn()
					cnDB.Dispose()
					adpt.Dispose()

				End Try

				' A failed fetch returns at once, without calling the max-rows handler.
				If result.Success = False Then Return result

			End If

			' Fires for capped results, whether they came from the cache or were just fetched.
			If result.IsMaxRows Then ApSv.HandleDALIsMaxRows?.Invoke(result)

			Return result
		Finally
			' The hide callback runs on every exit, including cache hits where the show callback
			' was never invoked.
			ApSv.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

#Region " Save "

	Public Function Save(ClientID As Integer?, ClientPriceReviewID As Integer?, NextPriceReviewDueDate As Date?, Notes As String, PriceReviewCompletedByUID As Integer?, PriceReviewDate As Date?) As Framework.ProcResult

		Dim Parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)()

		Dim ExceptionGUID As String = Nothing

		ApSv.LastActivityDateTime = Date.Now

		Try

			Parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			' InputOutput, so the procedure can write back the id, which is then returned in
			' ReturnValue.
			Parameters.Add(ParameterHelper.CreateParameter("ClientPriceReviewID", SqlDbType.Int, ParameterDirection.InputOutput, ClientPriceReviewID))
			Parameters.Add(ParameterHelper.CreateParameter("NextPriceReviewDueDate", SqlDbType.Date, ParameterDirection.Input, NextPriceReviewDueDate))
			Parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			Parameters.Add(ParameterHelper.CreateParameter("PriceReviewCompletedByUID", SqlDbType.Int, ParameterDirection.Input, PriceReviewCompletedByUID))
			Parameters.Add(ParameterHelper.CreateParameter("PriceReviewDate", SqlDbType.Date, ParameterDirection.Input, PriceReviewDate))

			Dim result As New Framework.ProcResult With {
				.ProcName = "usp_SaveClientPriceReview",
				.RootName = "ClientPriceReview",
				.Parameters = Parameters,
				.ProcType = Enums.ProcType.SAVE
			}

			ApSv.ShowDALHourGlass?.Invoke()

			Dim cnDB As New GALROREN.Common.DAL.Framework.Connection()

			Dim cmd As SqlCommand

			Dim t1 As Long = Date.Now.Ticks

			Try

				If (cnDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then Throw New Exception(cnDB.ConnectionError)

				cmd = New SqlCommand With {
					.Connection = cnDB.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = ApSv.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveClientPriceReview),
					.CommandText = result.ProcName
				}

				cmd.Parameters.AddRange(Parameters.ToArray())

				cmd.ExecuteNonQuery()

				' A null output id is turned into an exception, so Finalise records the call as
				' failed even though the procedure ran.
				If cmd.Parameters("@ClientPriceReviewID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ClientPriceReviewID")
				End If

				result.ReturnValue = cmd.Parameters("@ClientPriceReviewID").Value

				result.Finalise(ExceptionGUID, t1)

			Catch ex_sql As SqlException
				result.Finalise(ExceptionGUID, t1, Nothing, Nothing, ex_sql)
			Catch ex_gen As Exception
				result.Finalise(ExceptionGUID, t1, Nothing, ex_gen)
			Finally

				' Clearing happens in Finally, so related caches are emptied even when the save
				' fails.
				CacheExpiry.ExpireSaveRelatedCache()

				If (cnDB IsNot Nothing) Then cnDB.CloseConn()
				cnDB.Dispose()

			End Try

			Return result
		Finally
			ApSv.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

#Region " Delete "

	Public Function Delete(ClientPriceReviewID As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

		Dim Parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)()

		Dim ExceptionGUID As String = Nothing

		ApSv.LastActivityDateTime = Date.Now

		Try

			' Only the review id is sent to the procedure.
			Parameters.Add(ParameterHelper.CreateParameter("ClientPriceReviewID", SqlDbType.Int, ParameterDirection.Input, ClientPriceReviewID))

			Dim result As New Framework.ProcResult With {
				.ProcName = "usp_DeleteClientPriceReview",
				.RootName = "ClientPriceReview",
				.Parameters = Parameters,
				.ProcType = Enums.ProcType.DELETE
			}

			ApSv.ShowDALHourGlass?.Invoke()

			Dim cnDB As New GALROREN.Common.DAL.Framework.Connection()

			Dim cmd As SqlCommand

			Dim t1 As Long = Date.Now.Ticks

			Try

				If (cnDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False) Then Throw New Exception(cnDB.ConnectionError)

				cmd = New SqlCommand With {
					.Connection = cnDB.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = ApSv.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteClientPriceReview),
					.CommandText = result.ProcName
				}

				cmd.Parameters.AddRange(Parameters.ToArray())

				cmd.ExecuteNonQuery()

				result.Finalise(ExceptionGUID, t1)

			Catch ex_sql As SqlException
				result.Finalise(ExceptionGUID, t1, Nothing, Nothing, ex_sql)
			Catch ex_gen As Exception
				result.Finalise(ExceptionGUID, t1, Nothing, ex_gen)
			Finally

				' As in Save, related caches are cleared whether or not the delete succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()

				If (cnDB IsNot Nothing) Then cnDB.CloseConn()
				cnDB.Dispose()

			End Try

			Return result
		Finally
			ApSv.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region

End Class

''' <summary>
''' Save and Delete clear the same three caches: this item cache and both list caches.
''' </summary>
Public Class CacheExpiry

#Region " Save "

	Public Shared Sub ExpireSaveRelatedCache()

		ApSv.DataLayer.ClientPriceReview.CacheItemList.Clear()
		ApSv.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
		ApSv.DataLayer.ClientPriceReview_List.CacheItemList.Clear()

	End Sub

#End Region

#Region " Delete "

	Public Shared Sub ExpireDeleteRelatedCache()

		ApSv.DataLayer.ClientPriceReview.CacheItemList.Clear()
		ApSv.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
		ApSv.DataLayer.ClientPriceReview_List.CacheItemList.Clear()

	End Sub

#End Region

End Class

Public Class CacheItem : Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "

	Public Property ClientPriceReviewID As Integer?

	''' <summary>
	''' Builds a new one-element parameter list on every read, taking the current
	''' ClientPriceReviewID.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
		Get
			Return New List(Of Microsoft.Data.SqlClient.SqlParameter)() From {
				ParameterHelper.CreateParameter("ClientPriceReviewID", SqlDbType.Int, ParameterDirection.Input, ClientPriceReviewID)
				}
		End Get
	End Property

#End Region

#Region " Public Properties "

	''' <summary>
	''' Copies the SQLParameters entries into a separate list.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get

			Dim params As New List(Of SqlParameter)

			params.AddRange(SQLParameters)

			Return params

		End Get
	End Property

#End Region

#Region " Constructors "

	Public Sub New()
		'needed, else can not initialise base class, or use start values in properties
	End Sub

	Public Sub New(ClientPriceReviewID As Integer?)

		Me.ClientPriceReviewID = ClientPriceReviewID

	End Sub

#End Region

End Class

''' <summary>
''' Upper-case column name constants for the client price review fields.
''' </summary>
Public Module Fields
	Public CLIENTID As String = "CLIENTID"
	Public CLIENTPRICEREVIEWID As String = "CLIENTPRICEREVIEWID"
	Public NEXTPRICEREVIEWDUEDATE As String = "NEXTPRICEREVIEWDUEDATE"
	Public NOTES As String = "NOTES"
	Public PRICEREVIEWCOMPLETEDBYUID As String = "PRICEREVIEWCOMPLETEDBYUID"
	Public PRICEREVIEWDATE As String = "PRICEREVIEWDATE"
End Module

End Namespace

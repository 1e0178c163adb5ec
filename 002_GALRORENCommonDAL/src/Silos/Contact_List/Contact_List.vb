' Loads contact rows for an optional client through the usp_GetContact_List stored procedure and
' keeps each result as a CacheItem in an in-memory list held by the API instance. Get first drops
' expired entries and then looks for a cached result that can answer the request. Only when none
' fits does it query the database, cut the result to the configured row limit and cache it. A
' successful answer goes through CacheItem.ApplyLinq, which returns a filtered copy, so the cached
' table is left as it was.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.Contact_List
''' <summary>
''' Column names of the contact result set; ApplyLinq reads the ISACTIVE column by this name.
''' </summary>
Public Module Fields
	Public ADDRESSID As String = "ADDRESSID"
	Public CLIENTID As String = "CLIENTID"
	Public CONTACTID As String = "CONTACTID"
	Public DEPARTMENT As String = "DEPARTMENT"
	Public EMAILADDRESS As String = "EMAILADDRESS"
	Public FAXNO As String = "FAXNO"
	Public FIRSTNAME As String = "FIRSTNAME"
	Public ISACTIVE As String = "ISACTIVE"
	Public ISKEYCONTACT As String = "ISKEYCONTACT"
	Public LASTNAME As String = "LASTNAME"
	Public MOBILEPHONE As String = "MOBILEPHONE"
	Public NOTES As String = "NOTES"
	Public OFFICEPHONE As String = "OFFICEPHONE"
	Public POSITION As String = "POSITION"
	Public SHORTADDRESS As String = "SHORTADDRESS"
	Public TITLEID As String = "TITLEID"
	Public CONTACTNAME As String = "CONTACTNAME"
	Public SHORTNOTES As String = "SHORTNOTES"
	Public ISWEEE As String = "ISWEEE"
	Public ISREPATASSETALLOWNERRECIPIENT As String = "ISREPATASSETALLOWNERRECIPIENT"
	Public ISCONSIGNMENTSUMMARYRECIPIENT As String = "ISCONSIGNMENTSUMMARYRECIPIENT"
	Public ISFOREIGNASSETRECIPIENT As String = "ISFOREIGNASSETRECIPIENT"
	Public ISREPATASSETSUGGESTEDOWNERRECIPIENT As String = "ISREPATASSETSUGGESTEDOWNERRECIPIENT"
	Public ISINVOICERECIPIENT As String = "ISINVOICERECIPIENT"
	Public ISSTATEMENTAPPROVALRECIPIENT As String = "ISSTATEMENTAPPROVALRECIPIENT"
End Module

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Cache of fetched results for this API instance; Get takes items out of this collection and
	''' puts them back while purging.
	''' </summary>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Contact_List"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has the given ID; no match and duplicate IDs
			' both give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Returns contact data for ClientID, which may be Nothing, with inactive rows removed when
	''' IsActive is True, reusing a cached result where one fits.
	''' </summary>
	Public Function [Get](Optional ClientID As Integer? = Nothing,
										 Optional IsActive As Boolean = False) As CacheItem

		Dim newItem As CacheItem = New CacheItem(ClientID:=ClientID, IsActive:=IsActive)

		With newItem
			.ProcName = "usp_GetContact_List"
			.RootName = "Contact_List"
			.RootDisplayName = "Contact_List"
		End With

		Dim userMessage As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try

			' The loop bound is read once, so each item present at the start is taken once; an
			' unexpired one is added back and an expired one is dropped.
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso Date.Compare(item.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(item)
			Next

			' Items are searched newest expiry first, so the freshest matching result wins.
			For Each itm As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
				' A truncated result lacks the rows past MaxRows, so it is reused only when both
				' ClientID and IsActive match exactly.
				If itm.IsMaxRows Then
					If ExactMatch(itm.ClientID, ClientID) AndAlso
						 ExactMatch(itm.IsActive, IsActive) Then
						newItem = itm
						Exit For
					Else
						Continue For
					End If
				Else
					If ExactMatch(itm.ClientID, ClientID) Then
						' A full result fetched with IsActive False can serve an IsActive True
						' request because ApplyLinq then filters on ISACTIVE; one fetched with
						' True cannot serve a False request.
						If Not itm.IsActive OrElse
							 itm.IsActive = IsActive Then
							newItem = itm
							Exit For
						End If
					End If
				End If
			Next

			' No cache hit: the item still has no data, so it gets a tick-based ID and the
			' per-procedure timeout, expiry and row-limit settings before the query.
			If newItem.MasterData Is Nothing Then
				With newItem
					.CacheItemID = Date.Now.Ticks
					.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_List)
					.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_List)
					.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_List)
				End With

				Dim conn As Connection = New Connection
				Dim command As SqlCommand
				Dim mySQLDataAdapter As New SqlDataAdapter
				Dim mySQLDataTable As New DataTable
				Dim exceptionDateTime As Long = Date.Now.Ticks

				newItem.Parameters = newItem.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()

					If Not conn.OpenConn(_appDbCredentials.Server,
															 _appDbCredentials.Database,
															 _appDbCredentials.UserName,
															 _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					command = New SqlCommand
					With command
						.Connection = conn.Conn
						.CommandType = Data.CommandType.StoredProcedure
						.CommandTimeout = newItem.QueryTimeout
						.CommandText = newItem.ProcName
						.Parameters.AddRange(newItem.SQLParameters.ToArray)
					End With
					mySQLDataAdapter.SelectCommand = command

					mySQLDataTable.BeginLoadData()
					mySQLDataAdapter.Fill(mySQLDataTable)
					mySQLDataTable.EndLoadData()

					Dim recCount As Integer = mySQLDataTable.Rows.Count

					' Example: with MaxRows 500 and 620 rows returned, only the first 500 rows are
					' kept and IsMaxRows is set.
					If newItem.MaxRows.HasValue AndAlso
						 recCount > newItem.MaxRows Then

						newItem.IsMaxRows = True
						mySQLDataTable = mySQLDataTable.AsEnumerable.Take(newItem.MaxRows.Value).CopyToDataTable
					End If

					newItem.MasterData = mySQLDataTable

					' Reached only after the fill succeeded; a query error skips the caching and
					' goes to the catch blocks.
					CacheItemList.Add(newItem)

					newItem.Finalise(userMessage, exceptionDateTime)

				Catch sqlex As SqlException

					' Errors are not rethrown; they are handed to Finalise along with the item.
					newItem.Finalise(userMessage, exceptionDateTime, sqlException:=sqlex)

				Catch ex As Exception

					newItem.Finalise(userMessage, exceptionDateTime, exception:=ex)

				Finally

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If

					conn.Dispose()

					mySQLDataAdapter.Dispose()

				End Try

				' A failed fetch returns the item unfiltered and skips both the max-rows handler
				' and ApplyLinq.
				If Not newItem.Success Then
					Return newItem
				End If

			End If
			If newItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newItem)
			' ApplyLinq gives the caller a copy that carries the requested IsActive, so a cached
			' item fetched with the other flag stays unchanged.
			Return newItem.ApplyLinq(IsActive:=IsActive)
		Finally
			' Runs on every exit, cache hits included, although the hourglass is shown only when
			' the database is queried.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ClientID As Integer?
	Public Property IsActive As Boolean

	''' <summary>
	''' Each read builds new SqlParameter objects, so the list stored in Parameters and the one
	''' added to the command are separate instances.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
								CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
								CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive)
						}
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ClientID As Integer?,
								 IsActive As Boolean)

		Me.ClientID = ClientID
		Me.IsActive = IsActive

	End Sub
	''' <summary>
	''' Copies the metadata into a new item whose IsActive is the argument, because the initializer
	''' overrides the constructor value, and then filters the rows into it.
	''' </summary>
	Public Function ApplyLinq(IsActive As Boolean) As CacheItem
		Dim newCacheItem As CacheItem = New CacheItem(ClientID:=ClientID, IsActive:=Me.IsActive) With {
				.IsActive = IsActive,
				.CacheItemID = CacheItemID,
				.CacheExpiryMins = CacheExpiryMins,
				.ExpiryDateTime = ExpiryDateTime,
				.ProcName = ProcName,
				.RootName = RootName,
				.RootDisplayName = RootDisplayName,
				.IsMaxRows = IsMaxRows
				}

		' SQLParameters always holds two entries, so the filtering branch is the one taken.
		If LinqParameters IsNot Nothing AndAlso
			 LinqParameters.Count > 0 Then
			Dim result As IEnumerable(Of DataRow)
			Try
				' With IsActive False every row passes; with True only rows whose ISACTIVE is True
				' pass. A DBNull in that column makes Field(Of Boolean) throw, and that error is
				' wrapped below.
				result = (From row In MasterData.AsEnumerable
						 Where (Not newCacheItem.IsActive OrElse (newCacheItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True))
						 Select row).ToList()
			Catch ex As Exception
				Throw New Exception("Linq filtering exception for Contact_List", ex)
			End Try

			If result IsNot Nothing AndAlso result.Count > 0 Then
				newCacheItem.MasterData = result.CopyToDataTable
			Else
				' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
				' instead, which keeps the columns but no rows.
				newCacheItem.MasterData = MasterData.Clone
			End If
		Else
			newCacheItem.MasterData = MasterData.Copy
		End If
		Return newCacheItem
	End Function

End Class

End Namespace

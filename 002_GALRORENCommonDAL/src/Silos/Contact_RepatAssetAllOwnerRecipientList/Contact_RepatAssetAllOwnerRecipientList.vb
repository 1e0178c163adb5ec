' Fetches the whole list from usp_GetContact_RepatAssetAllOwnerRecipientList, which takes no
' parameters, and keeps results in an in-memory cache held by the API instance. Get purges expired
' entries and returns the cached item with the latest expiry if any remain. Otherwise it queries
' the database, cuts the result to the configured row limit and caches the new item. The cached
' CacheItem itself is returned, so callers share its table.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.Contact_RepatAssetAllOwnerRecipientList
''' <summary>
''' Column names of the rows the procedure returns.
''' </summary>
Public Module Fields
	Public CLIENTNAME As String = "CLIENTNAME"
	Public CONTACTNAME As String = "CONTACTNAME"
	Public EMAILADDRESS As String = "EMAILADDRESS"
	Public CONTACTID As String = "CONTACTID"
	Public CLIENTID As String = "CLIENTID"
End Module

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Contact_RepatAssetAllOwnerRecipientList"

	''' <summary>
	''' True only when exactly one cached item has this ID; no match and duplicates both give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get]() As CacheItem

		Dim newItem As CacheItem = New CacheItem

		With newItem
			.ProcName = "usp_GetContact_RepatAssetAllOwnerRecipientList"
			.RootName = "Contact_RepatAssetAllOwnerRecipientList"
			.RootDisplayName = "Contact_RepatAssetAllOwnerRecipientList"
		End With

		Dim userMessage As String = Nothing
		APSV.LastActivityDateTime = Date.Now

		Try

			' The count is read once, so every item present at the start is taken once and only
			' unexpired ones are put back.
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso Date.Compare(item.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(item)
			Next

			' Without parameters any cached result fits the request, so the one with the latest
			' expiry is taken.
			For Each itm As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
				newItem = itm
				Exit For
			Next

			' Nothing was cached, so the new item gets a tick-based ID and the procedure's
			' timeout, expiry and row-limit settings before querying.
			If newItem.MasterData Is Nothing Then
				With newItem
					.CacheItemID = Date.Now.Ticks
					.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_RepatAssetAllOwnerRecipientList)
					.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_RepatAssetAllOwnerRecipientList)
					.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_RepatAssetAllOwnerRecipientList)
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

					' If the procedure returns more rows than MaxRows, for example 1,200 against
					' 1,000, the first 1,000 are kept and IsMaxRows is set.
					If newItem.MaxRows.HasValue AndAlso
						 recCount > newItem.MaxRows Then

						newItem.IsMaxRows = True
						mySQLDataTable = mySQLDataTable.AsEnumerable.Take(newItem.MaxRows.Value).CopyToDataTable
					End If

					newItem.MasterData = mySQLDataTable

					CacheItemList.Add(newItem)

					newItem.Finalise(userMessage, exceptionDateTime)

				Catch sqlex As SqlException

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

				' A failed query returns the item as Finalise left it, without calling the
				' max-rows handler.
				If Not newItem.Success Then
					Return newItem
				End If

			End If
			If newItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newItem)
			' No copy is made here, so a caller that changes MasterData changes the cached item
			' too.
			Return newItem
		Finally
			' Runs on every exit, including cache hits, where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	''' <summary>
	''' The procedure takes no parameters, so this list is always empty and an empty Parameters list
	''' is stored and added to the command.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter)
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

End Class

End Namespace

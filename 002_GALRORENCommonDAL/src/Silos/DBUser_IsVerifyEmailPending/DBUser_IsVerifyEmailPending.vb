' Runs a stored procedure that takes no parameters, loads its rows into a DataTable and keeps that
' table in an in-memory cache owned by each API instance. Get first drops expired entries and then
' returns the live entry with the latest expiry. Only when no entry holds data does it open a
' connection with the constructor's credentials, fill a table, cap it at the configured row limit
' and cache it. A failed fetch is finalised with its exception and returned. HideDALHourGlass runs
' on every exit, and the max-rows callback fires for any capped result.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_IsVerifyEmailPending
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' BlockingCollection is thread-safe, so Get can take and re-add items while other callers read
	''' the cache.
	''' </summary>
	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "DBUser_IsVerifyEmailPending"

	''' <summary>
	''' True only when exactly one cached item has this ID; IDs are the Date.Now.Ticks taken when
	''' the item was fetched.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get]() As CacheItem

		Dim result As New CacheItem
		result.ProcName = "usp_Permissions_GetDBUser_IsVerifyEmailPending"
		result.RootName = "DBUser_IsVerifyEmailPending"
		result.RootDisplayName = "DBUser_IsVerifyEmailPending"

		Dim filterDescription As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try
			' --- Watch for LINQ WHERE with no Parameters
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim oItem As CacheItem = Nothing
				If Me.CacheItemList.TryTake(oItem) AndAlso oItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(oItem)
			Next
			' ---

			For Each oItem As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
				result = oItem
				Exit For
			Next

			If result.MasterData Is Nothing Then

				result.CacheItemID = Date.Now.Ticks
				result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsVerifyEmailPending)
				result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsVerifyEmailPending)
				result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_IsVerifyEmailPending)

				Dim deferredConnection As New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTime As Long = Date.Now.Ticks

				' SQLParameters builds a new list on each read, so Parameters and the command hold
				' separate SqlParameter objects; an SqlParameter can belong to only one command's
				' collection.
				result.Parameters = result.SQLParameters

				Try

					APSV.ShowDALHourGlass?.Invoke()

					If Not deferredConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(deferredConnection.ConnectionError)
					End If

					cmd = New SqlCommand With {.Connection = deferredConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
					cmd.Parameters.AddRange(result.SQLParameters.ToArray())
					da.SelectCommand = cmd
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					Dim rowCount = dt.Rows.Count

					' For example, with MaxRows 500 and 620 rows returned, the first 500 rows are
					' kept and IsMaxRows is set.
					If rowCount > result.MaxRows Then
						result.IsMaxRows = True
						dt = dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable()
					End If

					result.MasterData = dt

					CacheItemList.Add(result)

					result.Finalise(filterDescription, startTime, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					result.Finalise(filterDescription, startTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(filterDescription, startTime, Nothing, ex, Nothing, False)
				Finally
					deferredConnection?.CloseConn()
					deferredConnection.Dispose()
					da.Dispose()
				End Try

				' A failed fetch is returned at once and skips the max-rows callback.
				If Not result.Success Then

					Return result

				End If

			End If

			If result.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(result)
			End If

			Return result

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
Public Class CacheExpiry
End Class
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem
	''' <summary>
	''' The procedure takes no parameters, so this returns a new empty list on each read.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter)
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

End Class
Public Module Fields
	Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
	Public DBUSERID As String = "DBUSERID"
	Public DISPLAYNAME As String = "DISPLAYNAME"
	Public EMAILADDRESS As String = "EMAILADDRESS"
	Public ISADMINSIGNUP As String = "ISADMINSIGNUP"
	Public ISEMAILADDRESSCHANGED As String = "ISEMAILADDRESSCHANGED"
	Public VALIDATIONCODE As String = "VALIDATIONCODE"
End Module
End Namespace

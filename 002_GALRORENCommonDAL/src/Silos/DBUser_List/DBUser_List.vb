' Fetches user rows from a stored procedure, filtered by search text and four flags, and caches
' each result in the API instance. A later call reuses a cached result when its filters are the
' same or narrower. Get purges expired entries, then picks the newest compatible entry or fetches,
' caps and caches a new table. ApplyLinq then returns a copy of that entry, filtered in memory to
' the requested flags. The cached entry keeps the filters it was fetched with, so one broad fetch
' can serve several narrower requests.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_List
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "DBUser_List"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	''' <summary>
	''' The defaults (no search text, all flags False, no role) make the broadest request.
	''' </summary>
	Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsNotSystem As Boolean = False, Optional UserRoleID As Integer? = Nothing, Optional IsCompositeActive As Boolean = False, Optional IsUseCase4Authorised As Boolean = False) As CacheItem

		Dim result As New CacheItem(DBSearchText, IsNotSystem, UserRoleID, IsCompositeActive, IsUseCase4Authorised)
		result.ProcName = "usp_Permissions_GetDBUser_List"
		result.RootName = "DBUser_List"
		result.RootDisplayName = "DBUser_List"

		Dim filterDescription As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try
			' --- Watch for LINQ WHERE with no Parameters
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim oItem As CacheItem = Nothing
				If Me.CacheItemList.TryTake(oItem) AndAlso oItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(oItem)
			Next
			' ---

			For Each oItem As CacheItem In From SortItem In CacheItemList Order By SortItem.ExpiryDateTime Descending
				' A capped entry holds only the first MaxRows rows, so it is reused only when all
				' five filters match exactly through ExactMatch.
				If oItem.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(oItem.DBSearchText, DBSearchText) OrElse Not GeneralHelpers.ExactMatch(oItem.IsNotSystem, IsNotSystem) OrElse Not GeneralHelpers.ExactMatch(oItem.UserRoleID, UserRoleID) OrElse Not GeneralHelpers.ExactMatch(oItem.IsCompositeActive, IsCompositeActive) OrElse Not GeneralHelpers.ExactMatch(oItem.IsUseCase4Authorised, IsUseCase4Authorised) Then
						Continue For
					End If
					result = oItem
					Exit For
				Else
					' A complete entry needs the same search text, using VB string equality, so
					' Nothing and "" match. Each flag on the entry must be unfiltered (False, or
					' no role) or equal to the request. For example, an entry fetched with
					' IsNotSystem False serves a request with IsNotSystem True, and ApplyLinq
					' keeps only the rows whose ISNOTSYSTEM is True.
					If oItem.DBSearchText = DBSearchText Then
						If Not oItem.IsNotSystem OrElse oItem.IsNotSystem = IsNotSystem Then
							If Not oItem.UserRoleID.HasValue OrElse GeneralHelpers.ExactMatch(oItem.UserRoleID, UserRoleID) Then
								If Not oItem.IsCompositeActive OrElse oItem.IsCompositeActive = IsCompositeActive Then
									If Not oItem.IsUseCase4Authorised OrElse oItem.IsUseCase4Authorised = IsUseCase4Authorised Then
										result = oItem
										Exit For
									End If
								End If
							End If
						End If
					End If
				End If
			Next

			If result.MasterData Is Nothing Then

				result.CacheItemID = Date.Now.Ticks
				result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
				result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)
				result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_List)

				Dim deferredConnection As New Framework.Connection
				Dim cmd As SqlCommand
				Dim da As New SqlDataAdapter
				Dim dt As New DataTable
				Dim startTime As Long = Date.Now.Ticks

				' SQLParameters builds new SqlParameter objects on each read, so the set stored in
				' Parameters is not the set attached to the command.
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

					' For example, with MaxRows 200 and 350 rows returned, 200 rows are kept,
					' IsMaxRows is set, and the entry can later serve only identical filters.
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

				' A failure returns the unfiltered result and skips both the max-rows callback and
				' ApplyLinq.
				If Not result.Success Then

					Return result

				End If

			End If

			If result.IsMaxRows Then
				APSV.HandleDALIsMaxRows?.Invoke(result)
			End If

			' A successful call returns a filtered copy instead of the cached entry itself. On a
			' fresh fetch these flags equal the ones sent to the procedure.
			Return result.ApplyLinq(IsNotSystem, UserRoleID, IsCompositeActive, IsUseCase4Authorised)

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
Public Class CacheExpiry
End Class
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem
	Public Property DBSearchText As String
	Public Property IsNotSystem As Boolean
	Public Property UserRoleID As Integer?
	Public Property IsCompositeActive As Boolean
	Public Property IsUseCase4Authorised As Boolean
	''' <summary>
	''' Builds a new parameter set from the current property values on every read; UserRoleID may be
	''' Nothing.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
				Helpers.ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem),
				Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID),
				Helpers.ParameterHelper.CreateParameter("IsCompositeActive", SqlDbType.Bit, ParameterDirection.Input, IsCompositeActive),
				Helpers.ParameterHelper.CreateParameter("IsUseCase4Authorised", SqlDbType.Bit, ParameterDirection.Input, IsUseCase4Authorised)
			}
		End Get
	End Property
	''' <summary>
	''' Copies SQLParameters, so it always holds five entries and ApplyLinq takes its filtering
	''' branch.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property

	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(DBSearchText As String, IsNotSystem As Boolean, UserRoleID As Integer?, IsCompositeActive As Boolean, IsUseCase4Authorised As Boolean)
		Me.DBSearchText = DBSearchText
		Me.IsNotSystem = IsNotSystem
		Me.UserRoleID = UserRoleID
		Me.IsCompositeActive = IsCompositeActive
		Me.IsUseCase4Authorised = IsUseCase4Authorised
	End Sub
	''' <summary>
	''' Starts from this entry's search text, then applies the four requested flags. Identity,
	''' expiry and row-limit metadata are copied, so the copy reports the cached entry's ID.
	''' </summary>
	Public Function ApplyLinq(IsNotSystem As Boolean, UserRoleID As Integer?, IsCompositeActive As Boolean, IsUseCase4Authorised As Boolean) As CacheItem

		Dim result As New CacheItem(DBSearchText, Me.IsNotSystem, Me.UserRoleID, Me.IsCompositeActive, Me.IsUseCase4Authorised)
		result.IsNotSystem = IsNotSystem
		result.UserRoleID = UserRoleID
		result.IsCompositeActive = IsCompositeActive
		result.IsUseCase4Authorised = IsUseCase4Authorised

		result.CacheItemID = CacheItemID
		result.CacheExpiryMins = CacheExpiryMins
		result.ExpiryDateTime = ExpiryDateTime
		result.ProcName = ProcName
		result.RootName = RootName
		result.RootDisplayName = RootDisplayName
		result.IsMaxRows = IsMaxRows

		If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

			Dim query As IEnumerable(Of DataRow)
			Try
				' Each filter applies only when set. IsNotSystem, IsCompositeActive and
				' IsUseCase4Authorised keep rows whose matching Boolean column is True, and a
				' UserRoleID keeps rows whose USERROLEID equals it. A False flag or a missing role
				' lets every row through.
				query = (From row In MasterData Where (Not result.IsNotSystem OrElse (result.IsNotSystem AndAlso row.Field(Of Boolean)(Fields.ISNOTSYSTEM))) AndAlso If(result.UserRoleID IsNot Nothing AndAlso result.UserRoleID IsNot Nothing, row.Field(Of Integer?)(Fields.USERROLEID) = result.UserRoleID, True) AndAlso (Not result.IsCompositeActive OrElse (result.IsCompositeActive AndAlso row.Field(Of Boolean)(Fields.ISCOMPOSITEACTIVE))) AndAlso (Not result.IsUseCase4Authorised OrElse (result.IsUseCase4Authorised AndAlso row.Field(Of Boolean)(Fields.ISUSECASE4AUTHORISED))) Select row).ToList()
			Catch ex As Exception
				' Any failure, such as a missing or null column, is rethrown with the original as
				' its inner exception.
				Throw New Exception("Linq filtering exception for DBUser_List", ex)
			End Try

			' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
			' an empty table with the same columns.
			If query IsNot Nothing AndAlso query.Count > 0 Then
				result.MasterData = query.CopyToDataTable()
			Else
				result.MasterData = MasterData.Clone
			End If

		Else

			' Copy duplicates both schema and rows, so the returned table does not share the
			' cached DataTable object.
			result.MasterData = MasterData.Copy

		End If

		Return result

	End Function

End Class
End Namespace

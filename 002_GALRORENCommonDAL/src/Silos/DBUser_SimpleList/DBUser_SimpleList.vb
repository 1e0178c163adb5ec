' Serves the user list from usp_GetDBUser_SimpleList through an in-memory cache of CacheItem
' objects. Each item holds a fetched table and the four filter values it was requested with.
' API.Get drops expired items, then reuses the newest cached item whose rows cover the request, or
' runs the procedure and caches a new item. Either way the result passes through
' CacheItem.ApplyLinq, which narrows rows by the Fields column names and returns a new item with
' its own table. Truncated fetches are flagged and reused only for identical filters.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DBUser_SimpleList

#Region "Cache Management"

	Public Class CacheExpiry

	End Class

#End Region

#Region "Fields"

	''' <summary>
	''' Column names in the procedure's result table that ApplyLinq reads when filtering rows.
	''' </summary>
	Public Module Fields

		Public DBUSERID As String = "DBUSERID"
		Public ISACTIVE As String = "ISACTIVE"
		Public USERINITIALS As String = "USERINITIALS"
		Public USERROLEID As String = "USERROLEID"
		Public ISINTERNAL As String = "ISINTERNAL"
		Public USERDISPLAYNAME As String = "USERDISPLAYNAME"
		Public ISNOTCLIENTINTERNAL As String = "ISNOTCLIENTINTERNAL"

	End Module

#End Region

#Region "Class"

	''' <summary>
	''' A False flag or a Nothing role means no restriction on that column, both here and in the
	''' procedure parameters.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property IsActive As Boolean
		Public Property UserRoleID As Integer?
		Public Property IsInternal As Boolean
		Public Property IsNotClientInternal As Boolean

		''' <summary>
		''' Calls CreateParameter again on every read, so each use gets a new list; a Nothing
		''' UserRoleID is passed on as is.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
					ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID),
					ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal),
					ParameterHelper.CreateParameter("IsNotClientInternal", SqlDbType.Bit, ParameterDirection.Input, IsNotClientInternal)
				}
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim lst As New List(Of SqlClient.SqlParameter)
				lst.AddRange(SQLParameters)
				Return lst
			End Get
		End Property

		Public Sub New()

		End Sub

		Public Sub New(IsActive As Boolean, UserRoleID As Integer?, IsInternal As Boolean, IsNotClientInternal As Boolean)
			Me.IsActive = IsActive
			Me.UserRoleID = UserRoleID
			Me.IsInternal = IsInternal
			Me.IsNotClientInternal = IsNotClientInternal
		End Sub

		''' <summary>
		''' Builds a new item with this item's cache metadata but the requested filters, and
		''' rebuilds MasterData from this item's rows so the cached table is never handed out.
		''' Example: an item cached with IsActive False and asked for True keeps only rows whose
		''' ISACTIVE is True.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean, UserRoleID As Integer?, IsInternal As Boolean, IsNotClientInternal As Boolean) As CacheItem
			Dim qCacheItem As New CacheItem(Me.IsActive, Me.UserRoleID, Me.IsInternal, Me.IsNotClientInternal)
			qCacheItem.IsActive = IsActive
			qCacheItem.UserRoleID = UserRoleID
			qCacheItem.IsInternal = IsInternal
			qCacheItem.IsNotClientInternal = IsNotClientInternal
			qCacheItem.CacheItemID = CacheItemID
			qCacheItem.CacheExpiryMins = CacheExpiryMins
			qCacheItem.ExpiryDateTime = ExpiryDateTime
			qCacheItem.ProcName = ProcName
			qCacheItem.RootName = RootName
			qCacheItem.RootDisplayName = RootDisplayName
			qCacheItem.IsMaxRows = IsMaxRows

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim rows As IEnumerable(Of DataRow)
				Try
					rows = MasterData.AsEnumerable.Where(Function(row)
															 ' A flag restricts only when True, and then the
															 ' row's matching column must also be True.
															 If qCacheItem.IsActive AndAlso (Not qCacheItem.IsActive OrElse Not row.Field(Of Boolean)(Fields.ISACTIVE)) Then Return False
															 ' A row with a null USERROLEID compares to Nothing,
															 ' and GetValueOrDefault turns that into False, so
															 ' the row is dropped whenever a role is requested.
															 If Not qCacheItem.UserRoleID Is Nothing AndAlso (qCacheItem.UserRoleID Is Nothing OrElse Not (row.Field(Of Integer?)(Fields.USERROLEID) = qCacheItem.UserRoleID).GetValueOrDefault) Then Return False
															 If qCacheItem.IsInternal AndAlso (Not qCacheItem.IsInternal OrElse Not row.Field(Of Boolean)(Fields.ISINTERNAL)) Then Return False
															 If qCacheItem.IsNotClientInternal AndAlso (Not qCacheItem.IsNotClientInternal OrElse Not row.Field(Of Boolean)(Fields.ISNOTCLIENTINTERNAL)) Then Return False
															 Return True
														 End Function).Select(Function(row As DataRow)
																				  Return row
																			  End Function).ToList()
				Catch ex As Exception
					' Failures such as a null in a Boolean column are rethrown with the original
					' as inner exception.
					Throw New Exception("Linq filtering exception for DBUser_SimpleList", ex)
				End Try
				' CopyToDataTable throws on an empty sequence, so with no matches Clone supplies
				' an empty table with the same columns.
				If Not rows Is Nothing AndAlso rows.Count > 0 Then
					qCacheItem.MasterData = rows.CopyToDataTable
				Else
					qCacheItem.MasterData = MasterData.Clone
				End If
			Else
				' Copy duplicates schema and rows, so the cached table is still not shared.
				qCacheItem.MasterData = MasterData.Copy
			End If
			Return qCacheItem
		End Function

	End Class


#End Region

#Region "API"

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' BlockingCollection defaults to a ConcurrentQueue, so TryTake removes from the front and
		''' Add appends at the back, which lets Get rotate items while purging.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "DBUser_SimpleList"

		''' <summary>
		''' True only when exactly one item carries the id; ids are DateTime.Now.Ticks at fetch
		''' time.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
			Optional IsActive As Boolean = False,
			Optional UserRoleID As Integer? = Nothing,
			Optional IsInternal As Boolean = False,
			Optional IsNotClientInternal As Boolean = False
		) As CacheItem
			Dim Item As New CacheItem(IsActive, UserRoleID, IsInternal, IsNotClientInternal)
			Item.ProcName = "usp_GetDBUser_SimpleList"
			Item.RootName = "DBUser_SimpleList"
			Item.RootDisplayName = "DBUser_SimpleList"
			Dim FailureMessage As String = Nothing
			APSV.LastActivityDateTime = DateTime.Now
			Try
				' Takes each item off once and puts back only those not yet expired; the count is
				' read once, so items added meanwhile are not examined.
				For i As Integer = 1 To CacheItemList.Count
					Dim ExpiredItem As CacheItem = Nothing
					If CacheItemList.TryTake(ExpiredItem) AndAlso ExpiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(ExpiredItem)
				Next
				' Latest expiry first, so the most recently fetched match wins.
				Dim CachedItems = CacheItemList.OrderByDescending(Function(tt) tt.ExpiryDateTime)
				For Each CachedItem In CachedItems
					' A truncated table may lack rows for other filters, so it is reused only on
					' an exact match of all four.
					If CachedItem.IsMaxRows Then
						If Not GeneralHelpers.ExactMatch(CachedItem.IsActive, IsActive) Then Continue For
						If Not GeneralHelpers.ExactMatch(CachedItem.UserRoleID, UserRoleID) Then Continue For
						If Not GeneralHelpers.ExactMatch(CachedItem.IsInternal, IsInternal) Then Continue For
						If Not GeneralHelpers.ExactMatch(CachedItem.IsNotClientInternal, IsNotClientInternal) Then Continue For
						Item = CachedItem
						Exit For
					Else
						' Otherwise an item qualifies when each of its filters is unset or equal
						' to the request, so its rows are a superset ApplyLinq can narrow.
						' Example: cached IsActive False serves a request for True, while cached
						' True is skipped for a request for False.
						If CachedItem.IsActive AndAlso Not CachedItem.IsActive = IsActive Then Continue For
						If CachedItem.UserRoleID.HasValue AndAlso Not GeneralHelpers.ExactMatch(CachedItem.UserRoleID, UserRoleID) Then Continue For
						If CachedItem.IsInternal AndAlso Not CachedItem.IsInternal = IsInternal Then Continue For
						If CachedItem.IsNotClientInternal AndAlso Not CachedItem.IsNotClientInternal = IsNotClientInternal Then Continue For
						Item = CachedItem
						Exit For
					End If
				Next
				' No cached match, so the procedure runs and the result is cached under a new
				' tick-based id.
				If Item.MasterData Is Nothing Then
					Item.CacheItemID = DateTime.Now.Ticks
					Item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
					Item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
					Item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDBUser_SimpleList)
					Dim conn As New Connection
					Dim Proc As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim ProcLaunchID As Long = DateTime.Now.Ticks
					Item.Parameters = Item.SQLParameters
					Try
						APSV.ShowDALHourGlass?.Invoke()
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If
						Proc = New SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = Item.QueryTimeout,
							.CommandText = Item.ProcName
						}
						Proc.Parameters.AddRange(Item.SQLParameters.ToArray)
						da.SelectCommand = Proc
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()
						' With MaxRows Nothing the lifted comparison yields Nothing and nothing is
						' cut; otherwise only the first MaxRows rows are kept and the item is
						' flagged.
						If dt.Rows.Count > Item.MaxRows Then
							Item.IsMaxRows = True
							dt = dt.AsEnumerable.Take(Item.MaxRows.Value).CopyToDataTable
						End If
						Item.MasterData = dt
						' Cached with the full unfiltered rows and the caller's filter values.
						CacheItemList.Add(Item)
						Item.Finalise(FailureMessage, ProcLaunchID)
					Catch SqlErr As SqlClient.SqlException
						Item.Finalise(FailureMessage, ProcLaunchID, , , SqlErr)
					Catch ex As Exception
						Item.Finalise(FailureMessage, ProcLaunchID, , ex)
					Finally
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						da.Dispose()
					End Try
					' A failed fetch is returned unfiltered, with Success False.
					If Not Item.Success Then Return Item
				End If
				If Item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Item)
				Return Item.ApplyLinq(IsActive, UserRoleID, IsInternal, IsNotClientInternal)
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

	End Class

#End Region

End Namespace

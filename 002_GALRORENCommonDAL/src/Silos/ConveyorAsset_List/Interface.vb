' Runs the usp_GetConveyorAsset_List stored procedure with optional date range, search text and
' status filters, and caches each result per API instance. Get has no web permission step, so
' PermissionString stays Nothing in every Finalise call. It prunes expired entries, reuses a
' cached item whose four filters match, and otherwise queries, caps the rows and stores the new
' item. The CacheItem subclass holds the four filters and turns them into the procedure's
' parameters, which also serve as the cache key.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ConveyorAsset_List
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Holds every successful result from Get on this instance, keyed by the four filter values the
	''' item carries.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ConveyorAsset_List"
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Any argument may be omitted; Nothing is passed to the procedure as that parameter's value
	''' and is also matched as part of the cache key.
	''' </summary>
	Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional DBSearchText As String = Nothing, Optional FilterConveyorStatusID As Integer? = Nothing) As CacheItem
		Dim vCacheItem As New CacheItem(DateFrom, DateTo, DBSearchText, FilterConveyorStatusID)
		vCacheItem.ProcName = "usp_GetConveyorAsset_List"
		vCacheItem.RootName = "ConveyorAsset_List"
		vCacheItem.RootDisplayName = "ConveyorAsset_List"
		Dim PermissionString As String = Nothing
		APSV.LastActivityDateTime = Date.Now
		Try
			'Retrieve a cached queryresult if available
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' A full pass over the entries counted at the start: for example, 4 entries with 2
				' expired leave 2. An entry that fails TryTake or has expired is simply not
				' re-added.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next
			' Newest expiry first, so the latest matching entry is chosen.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(item.FilterConveyorStatusID, FilterConveyorStatusID) Then
						vCacheItem = item
						Exit For
					End If
				Else
					' Untruncated entries compare search text with Visual Basic string equality,
					' whereas truncated entries use ExactMatch for all four filters.
					If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso item.DBSearchText = DBSearchText AndAlso GeneralHelpers.ExactMatch(item.FilterConveyorStatusID, FilterConveyorStatusID) Then
						vCacheItem = item
						Exit For
					End If
				End If
			Next
			' Reached with the fresh item from the start of Get whenever no cached entry matched.
			If vCacheItem.MasterData Is Nothing Then
				'Cached queryresult does not exist, create cache item then execute proc
				vCacheItem.CacheItemID = Date.Now.Ticks
				vCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorAsset_List)
				vCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorAsset_List)
				vCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorAsset_List)
				Dim Conn As New Connection
				Dim SQLComm As SqlClient.SqlCommand
				Dim SQLDA As New SqlClient.SqlDataAdapter()
				Dim Data As New DataTable
				Dim StartDateTime As Long = Date.Now.Ticks
				' Records the parameter values on the item; the command receives a separately
				' built list from the same property.
				vCacheItem.Parameters = vCacheItem.SQLParameters
				Try
					APSV.ShowDALHourGlass?.Invoke()
					If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
					SQLComm = New SqlClient.SqlCommand With {
					  .Connection = Conn.Conn,
					  .CommandType = CommandType.StoredProcedure,
					  .CommandTimeout = vCacheItem.QueryTimeout,
					  .CommandText = vCacheItem.ProcName
					}
					SQLComm.Parameters.AddRange(vCacheItem.SQLParameters.ToArray)
					SQLDA.SelectCommand = SQLComm
					Data.BeginLoadData()
					SQLDA.Fill(Data)
					Data.EndLoadData()
					' For example, with MaxRows 1000 and 1200 rows returned, the first 1000 rows
					' are kept and IsMaxRows is set.
					If Data.Rows.Count > vCacheItem.MaxRows Then
						'Result truncated
						vCacheItem.IsMaxRows = True
						Data = Data.AsEnumerable.Take(vCacheItem.MaxRows).CopyToDataTable
					End If
					vCacheItem.MasterData = Data
					' Cached before Finalise runs, and never on the exception paths below.
					CacheItemList.Add(vCacheItem)
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, Nothing, Nothing, False)
				Catch SQLException As SqlClient.SqlException
					' SQL errors and other exceptions occupy different argument positions in
					' Finalise.
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, Nothing, SQLException, False)
				Catch exception As Exception
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, exception, Nothing, False)
				Finally
					Conn?.CloseConn()
					Conn.Dispose()
					SQLDA.Dispose()
				End Try
				' Failed items leave here, so the truncation handler never sees them.
				If vCacheItem.Success = False Then Return vCacheItem
			End If
			If vCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(vCacheItem)
			Return vCacheItem
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
Public Class CacheExpiry

End Class
Public Class CacheItem
	Inherits Framework.CacheItem
	Public Property DateFrom As Date?
	Public Property DateTo As Date?
	Public Property DBSearchText As String
	Public Property FilterConveyorStatusID As Integer?
	''' <summary>
	''' Four input parameters whose names and order are fixed here; the dates are sent as SQL Date,
	''' the text as VarChar and the status as Int.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
			DAL.Helpers.ParameterHelper.CreateParameter(
				fieldName:="DateFrom",
				sqlType:=SqlDbType.Date,
				direction:=ParameterDirection.Input,
				Value:=DateFrom),
			DAL.Helpers.ParameterHelper.CreateParameter(
				fieldName:="DateTo",
				sqlType:=SqlDbType.Date,
				direction:=ParameterDirection.Input,
				Value:=DateTo),
			DAL.Helpers.ParameterHelper.CreateParameter(
				fieldName:="DBSearchText",
				sqlType:=SqlDbType.VarChar,
				direction:=ParameterDirection.Input,
				Value:=DBSearchText),
			DAL.Helpers.ParameterHelper.CreateParameter(
				fieldName:="FilterConveyorStatusID",
				sqlType:=SqlDbType.Int,
				direction:=ParameterDirection.Input,
				Value:=FilterConveyorStatusID)}
		End Get
	End Property
	''' <summary>
	''' Copies SQLParameters into a new list.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim vListOfParameters As New List(Of SqlClient.SqlParameter)
			vListOfParameters.AddRange(SQLParameters)
			Return vListOfParameters
		End Get
	End Property
	Public Sub New()
	End Sub
	''' <summary>
	''' Stores the filters that both the procedure parameters and the cache lookup read.
	''' </summary>
	Public Sub New(DateFrom As Date?, DateTo As Date?, DBSearchText As String, FilterConveyorStatusID As Integer?)
		Me.DateFrom = DateFrom
		Me.DateTo = DateTo
		Me.DBSearchText = DBSearchText
		Me.FilterConveyorStatusID = FilterConveyorStatusID
	End Sub

End Class
Public Module Fields
	''' <summary>
	''' Column-name keys for reading the list's result rows.
	''' </summary>
	Public ADDEDDATETIME As String = "ADDEDDATETIME"
	Public ASSETSERIALNO As String = "ASSETSERIALNO"
	Public CONVEYORASSETID As String = "CONVEYORASSETID"
	Public CONVEYORSTATUSNAME As String = "CONVEYORSTATUSNAME"
	Public FILTERCONVEYORSTATUSID As String = "FILTERCONVEYORSTATUSID"
	Public ISNOTSUCCESS As String = "ISNOTSUCCESS"
	Public LANENO As String = "LANENO"
	Public MODENAME As String = "MODENAME"
	Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
	Public SHORTWARNINGMESSAGE As String = "SHORTWARNINGMESSAGE"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public UNIQUEIDENTIFIER As String = "UNIQUEIDENTIFIER"
End Module
End Namespace

' Fetches a single conveyor asset through the usp_GetConveyorAsset stored procedure and keeps the
' results in an in-memory cache owned by each API instance. Get first applies the web permission
' rule, then drops expired entries and looks for a cached item with the same asset ID. Only on a
' miss does it open a connection, run the procedure, cap the rows and store the result. Database
' failures are reported through Finalise on the returned item rather than thrown. Shared APSV
' hooks show and hide a busy indicator and handle truncated results.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ConveyorAsset
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ConveyorAsset"
	''' <summary>
	''' True only when exactly one cached entry has this CacheItemID, so both no match and duplicate
	''' matches give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function [Get](Optional ConveyorAssetID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
		Dim vCacheItem As New CacheItem(ConveyorAssetID)
		vCacheItem.ProcName = "usp_GetConveyorAsset"
		vCacheItem.RootName = "ConveyorAsset"
		vCacheItem.RootDisplayName = "ConveyorAsset"
		Dim PermissionString As String = Nothing
		APSV.LastActivityDateTime = Date.Now
		Try
			' In web mode, a call without a WebUID is finalised at once and runs no query; it is
			' the only Finalise call here whose last argument is True.
			If APSV.IsWeb Then
				If WebUID Is Nothing Then
					vCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return vCacheItem
				End If
			End If
			If WebUID IsNot Nothing Then
				' If the user lookup fails, its ExtendedErrorMessage is passed on and no query
				' runs. Otherwise the first row's composite user name becomes the permission
				' string handed to every later Finalise.
				Dim PermissionCacheItem As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
				If PermissionCacheItem.Success = False Then
					vCacheItem.Finalise(PermissionString, Nothing, PermissionCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
					Return vCacheItem
				End If
				PermissionString = PermissionCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
			End If
			'Retrieve a cached queryresult if available
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				' Each entry is taken out once and only unexpired ones are put back. For example,
				' 3 entries with one expired give 3 takes and 2 adds, leaving 2.
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next
			' Entries are scanned newest expiry first, so the most recently cached match wins.
			' Both branches apply the same ID match, so truncated and full entries are reused
			' alike.
			For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.ConveyorAssetID, ConveyorAssetID) Then
						vCacheItem = item
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(item.ConveyorAssetID, ConveyorAssetID) Then
						vCacheItem = item
						Exit For
					End If
				End If
			Next
			If vCacheItem.MasterData Is Nothing Then
				'Cached queryresult does not exist, create cache item then execute proc
				vCacheItem.CacheItemID = Date.Now.Ticks
				' The CacheItemID comes from the tick clock, and the timeout, cache lifetime and
				' row cap are looked up for this procedure.
				vCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorAsset)
				vCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorAsset)
				vCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorAsset)
				Dim Conn As New Connection
				Dim SQLComm As SqlClient.SqlCommand
				Dim SQLDA As New SqlClient.SqlDataAdapter()
				Dim Data As New DataTable
				Dim StartDateTime As Long = Date.Now.Ticks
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
					' Rows beyond MaxRows are dropped and the item is flagged. For example,
					' MaxRows 500 with 501 rows keeps the first 500, while exactly 500 rows is not
					' flagged.
					If Data.Rows.Count > vCacheItem.MaxRows Then
						'Result truncated
						vCacheItem.IsMaxRows = True
						Data = Data.AsEnumerable.Take(vCacheItem.MaxRows).CopyToDataTable
					End If
					vCacheItem.MasterData = Data
					' The item is cached only after the data has fully loaded, so an earlier
					' failure leaves the cache unchanged.
					CacheItemList.Add(vCacheItem)
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, Nothing, Nothing, False)
				Catch SQLException As SqlClient.SqlException
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, Nothing, SQLException, False)
				Catch exception As Exception
					vCacheItem.Finalise(PermissionString, StartDateTime, Nothing, exception, Nothing, False)
				Finally
					Conn?.CloseConn()
					Conn.Dispose()
					SQLDA.Dispose()
				End Try
				If vCacheItem.Success = False Then Return vCacheItem
			End If
			' Runs for cached and fresh results alike whenever the stored data was cut.
			If vCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(vCacheItem)
			Return vCacheItem
		Finally
			' Hides the busy indicator on every exit, including the early returns made before it
			' was shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

End Class
Public Class CacheExpiry

End Class
Public Class CacheItem
	Inherits Framework.CacheItem
	Public Property ConveyorAssetID As Integer?
	''' <summary>
	''' Builds a new list on every read, so the list stored in Parameters and the one added to the
	''' command are separate lists.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
		Get
			Return New List(Of SqlClient.SqlParameter) From {
			DAL.Helpers.ParameterHelper.CreateParameter(
				fieldName:="ConveyorAssetID",
				sqlType:=SqlDbType.Int,
				direction:=ParameterDirection.Input,
				Value:=ConveyorAssetID)}
		End Get
	End Property
	Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
		Get
			Dim vListOfParameters As New List(Of SqlClient.SqlParameter)
			vListOfParameters.AddRange(SQLParameters)
			Return vListOfParameters
		End Get
	End Property
	Public Sub New()
	End Sub
	Public Sub New(ConveyorAssetID As Integer?)
		Me.ConveyorAssetID = ConveyorAssetID
	End Sub

End Class
Public Module Fields
	''' <summary>
	''' Column-name keys for reading result rows, used the same way as
	''' DBUser_DALSecurity.Fields.COMPOSITEUSERNAME above.
	''' </summary>
	Public CONVEYORASSETID As String = "CONVEYORASSETID"
	Public ERRORMESSAGE As String = "ERRORMESSAGE"
	Public WARNINGMESSAGE As String = "WARNINGMESSAGE"
	Public LANENO As String = "LANENO"
End Module
End Namespace

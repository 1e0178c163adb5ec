' Reads login session rows for a user through usp_Permissions_GetLoginSession and keeps the
' results in an in-memory cache. Get first drops expired entries, then looks for a live entry
' whose DBUserID exactly matches. Only on a miss does it query the database, trim the table to the
' configured row limit and add the new entry to CacheItemList. CacheItem holds the user ID and
' builds the single SQL parameter, and Fields names the columns. Failures are recorded on the
' returned item through Finalise rather than thrown.
Imports System.Runtime.CompilerServices
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.LoginSession

	Public Class API

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "LoginSession"

		Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

		''' <summary>
		''' True only when exactly one cached item carries this ID; no match and duplicate IDs both
		''' give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			Me._appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](Optional DBUserID As Integer? = Nothing) As CacheItem

			' Starts as an empty miss item; it is replaced if a cached match is found, and
			' otherwise becomes the entry that is fetched and cached.
			Dim CachedData As New CacheItem(DBUserID)
			CachedData.ProcName = "usp_Permissions_GetLoginSession"
			CachedData.RootName = "LoginSession"
			CachedData.RootDisplayName = "LoginSession"

			Dim exceptionMessageProcDebug As String = vbNullString

			APSV.LastActivityDateTime = DateTime.Now

			Try

				' Each pass takes one item and re-adds it only if it has not expired; with the
				' collection's default first-in-first-out order, Count passes visit each item once
				' and leave only live entries.
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
				Next

				' Latest expiry first, so when several entries match the same user the most
				' recently cached one wins; truncated and complete entries are matched the same
				' way.
				For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
					If item.IsMaxRows Then
						If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
							CachedData = item
							Exit For
						End If
					Else
						If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
							CachedData = item
							Exit For
						End If
					End If
				Next

				' Entries are only added to the list after MasterData is set, so a cache hit skips
				' this block and only a miss reaches the database.
				If CachedData.MasterData Is Nothing Then
					' The tick count gives the new entry the ID that CacheExists looks up.
					CachedData.CacheItemID = DateTime.Now.Ticks
					CachedData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)
					CachedData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)
					CachedData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetLoginSession)

					Dim DBConn As New Framework.Connection
					Dim cmdProc As SqlClient.SqlCommand
					Dim AdapterProc As New SqlClient.SqlDataAdapter
					Dim ProcMasterData As New DataTable
					Dim StartDateTime As Long = DateTime.Now.Ticks
					' SQLParameters builds a new list on each read, so the parameters recorded
					' here are separate objects from those attached to the command below.
					CachedData.Parameters = CachedData.SQLParameters
					Try

						APSV.ShowDALHourGlass?.Invoke()

						If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

						cmdProc = New SqlClient.SqlCommand
						cmdProc.Connection = DBConn.Conn
						cmdProc.CommandType = CommandType.StoredProcedure
						cmdProc.CommandTimeout = CachedData.QueryTimeout

						cmdProc.CommandText = CachedData.ProcName
						cmdProc.Parameters.AddRange(CachedData.SQLParameters.ToArray())
						AdapterProc.SelectCommand = cmdProc

						ProcMasterData.BeginLoadData()
						AdapterProc.Fill(ProcMasterData)
						ProcMasterData.EndLoadData()

						Dim RowCount As Integer = ProcMasterData.Rows.Count

						' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only
						' the first 500 rows are kept; a Nothing MaxRows means no limit.
						If CachedData.MaxRows IsNot Nothing AndAlso RowCount > CachedData.MaxRows Then
							CachedData.IsMaxRows = True
							ProcMasterData = ProcMasterData.AsEnumerable.Take(CachedData.MaxRows).CopyToDataTable
						End If

						CachedData.MasterData = ProcMasterData

						' Reached only after a successful fill, so a failed query never leaves an
						' entry in the cache.
						CacheItemList.Add(CachedData)

						CachedData.Finalise(exceptionMessageProcDebug, StartDateTime)

					Catch ex As SqlClient.SqlException
						CachedData.Finalise(exceptionMessageProcDebug, StartDateTime, sqlException:=ex)
					Catch ex As Exception
						CachedData.Finalise(exceptionMessageProcDebug, StartDateTime, exception:=ex)
					Finally
						If DBConn IsNot Nothing Then
							DBConn.CloseConn()
						End If
						DBConn.Dispose()
						AdapterProc.Dispose()
					End Try

					' A failed fetch returns at once, skipping the max-rows notification.
					If Not CachedData.Success Then Return CachedData

				End If

				' Raised for truncated results whether they came from the cache or from a fresh
				' query.
				If CachedData.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CachedData)

				Return CachedData

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class

	Public Class CacheExpiry

	End Class

	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property DBUserID As Integer?

		''' <summary>
		''' A new list on every read, so each command gets parameter objects not already owned by
		''' another parameter collection.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				Return New List(Of SqlClient.SqlParameter) From {
					GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID)
				}
			End Get
		End Property

		''' <summary>
		''' A separate copy of SQLParameters that a caller can extend without changing it.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				Dim ParamList As New List(Of SqlClient.SqlParameter)
				ParamList.AddRange(SQLParameters)
				Return ParamList
			End Get
		End Property

		Public Sub New()
		End Sub

		''' <summary>
		''' Sets the key that Get matches cached entries against.
		''' </summary>
		Public Sub New(DBUserID As Integer?)
			Me.DBUserID = DBUserID

		End Sub

	End Class

End Namespace

#Region "Column Metadata"

Namespace Silos.LoginSession

	''' <summary>
	''' Column names for reading the LoginSession data rows.
	''' </summary>
	Public Module Fields
		Public ADDEDDATETIME As String = "ADDEDDATETIME"
		Public DBUSERID As String = "DBUSERID"
		Public PROCESSID As String = "PROCESSID"
		Public SESSIONID As String = "SESSIONID"
	End Module

End Namespace

#End Region

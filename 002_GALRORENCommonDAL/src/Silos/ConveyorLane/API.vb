' Reads and saves conveyor lane rows through stored procedures, and keeps read results in an
' in-memory cache. Get first drops expired cache entries. It then reuses the entry with a matching
' ConveyorLaneID and the latest expiry, and only on a miss runs usp_GetConveyorLane, trims the
' rows to the configured limit and stores the new entry. Save sends the lane flags to
' usp_SaveConveyorLane, reads the lane ID back from the output parameter, then clears this and
' related caches through CacheExpiry so later reads query again. Both methods report outcome and
' errors through Finalise on the returned object rather than throwing, and wrap database work in
' the shared hourglass callbacks.
Imports System.Reflection.Emit
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Reflection

Namespace Silos.ConveyorLane

Public Class API
    ''' <summary>
    ''' Supplies the server, database and login for every connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of fetched results: Get prunes and searches it, and CacheExpiry clears it
    ''' after each save.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ConveyorLane"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so zero matches and duplicate matches
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

	''' <summary>
	''' Returns a cache item whose Success and MasterData describe the outcome, and a Nothing
	''' ConveyorLaneID goes unchanged into both the cache lookup and the procedure parameter.
	''' </summary>
	Public Function [Get](Optional ConveyorLaneID? As Integer = Nothing) As CacheItem
		Dim ci As CacheItem = New CacheItem(ConveyorLaneID)

		ci.ProcName = "usp_GetConveyorLane"
		ci.RootName = "ConveyorLane"
		ci.RootDisplayName = "ConveyorLane"

		Dim UserName As String = Nothing

		APSV.LastActivityDateTime = Date.Now

		Try
			' Cycles through the collection once, using the count taken at the start: each item is
			' taken out and put back only if it has not expired. Example: 3 entries with 1 expired
			' give 3 takes and 2 adds, leaving 2.
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
			Next

			' Latest-expiring entries are checked first, so when several match, the freshest one
			' is reused; an entry is accepted only on an exact ConveyorLaneID match.
			For Each item As CacheItem In From cachedItem As CacheItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending
				If item.IsMaxRows Then
					If GeneralHelpers.ExactMatch(item.ConveyorLaneID, ConveyorLaneID) Then
						ci = item
						Exit For
					End If

				ElseIf GeneralHelpers.ExactMatch(item.ConveyorLaneID, ConveyorLaneID) Then
					ci = item
					Exit For
				End If
			Next

			' No cached data was found, so the query runs, and the current tick count becomes the
			' new entry's ID, the value CacheExists looks up.
			If ci.MasterData Is Nothing Then
				ci.CacheItemID = Date.Now.Ticks
				' Timeout, expiry minutes and row limit all come from per-procedure settings in
				' the data layer.
				ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetConveyorLane)
				ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetConveyorLane)
				ci.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetConveyorLane)

				Dim oConnection As Connection = New Connection()
				Dim oCommand As SqlCommand
				Dim oDataAdapter As SqlDataAdapter = New SqlDataAdapter()
				Dim oDataTable As DataTable = New DataTable()
				Dim ProcStartTicks As Long = Date.Now.Ticks

				ci.Parameters = ci.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()

					' A failed open becomes an exception, so the general Catch below records
					' ConnectionError through Finalise.
					If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(oConnection.ConnectionError)
					End If

					oCommand = New SqlCommand
					oCommand.Connection = oConnection.Conn
					oCommand.CommandType = CommandType.StoredProcedure
					oCommand.CommandTimeout = ci.QueryTimeout
					oCommand.CommandText = ci.ProcName
					' SQLParameters builds fresh SqlParameter objects on each read, so these are
					' separate from the ones stored in ci.Parameters, since a parameter can belong
					' to only one command's collection.
					oCommand.Parameters.AddRange(ci.SQLParameters.ToArray)

					oDataAdapter.SelectCommand = oCommand

					oDataTable.BeginLoadData()
					oDataAdapter.Fill(oDataTable)
					oDataTable.EndLoadData()

					' Results over the limit are cut to the first MaxRows rows and flagged.
					' Example: MaxRows 500 with 620 rows returned keeps 500 and sets IsMaxRows.
					If oDataTable.Rows.Count > ci.MaxRows Then
						ci.IsMaxRows = True
						oDataTable = (From row As DataRow In oDataTable.AsEnumerable Take ci.MaxRows).CopyToDataTable
					End If

					ci.MasterData = oDataTable
					' The entry is cached with its data in place before Finalise runs, and a
					' failed fill never reaches this line, so failures are not cached.
					CacheItemList.Add(ci)

                    ci.Finalise(UserName, ProcStartTicks, Nothing, Nothing, Nothing, False)

                Catch SQLEx As SqlException
					' SQL errors and other errors go to separate Finalise arguments.
					ci.Finalise(UserName, ProcStartTicks, Nothing, Nothing, SQLEx, False)
				Catch Ex As Exception
					ci.Finalise(UserName, ProcStartTicks, Nothing, Ex, Nothing, False)
				Finally
					If oConnection IsNot Nothing Then oConnection.CloseConn()
					oConnection.Dispose()
					oDataAdapter.Dispose()
				End Try

				' A failed fetch returns at once and skips the max-rows callback.
				If Not ci.Success Then
					Return ci
				End If
			End If

			' Fires for fresh and cached trimmed results alike, so callers are told each time a
			' limited result is handed out.
			If ci.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(ci)
            End If

			Return ci

		Finally
			' Runs on every return path, including cache hits where the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

	''' <summary>
	''' Returns a ProcResult whose ReturnValue holds the ID the procedure writes back into the
	''' ConveyorLaneID parameter.
	''' </summary>
	Public Function Save(ConveyorLaneID As Integer?, IsError As Boolean, IsOtherOutput As Boolean, IsOtherOwner As Boolean, IsWorkReqAtCheckIn As Boolean, IsUnknownOwner As Boolean, IsDisposal As Boolean, IsForeignAssetOrUnknown As Boolean, IsQuarantineOrStorage As Boolean, IsTriageRefubishment As Boolean) As ProcResult

		Dim Parameters As New List(Of SqlParameter)
		Dim UserName As String = Nothing

		APSV.LastActivityDateTime = Date.Now


		Try
			' InputOutput so the procedure can both receive the lane ID and send one back.
			Parameters.Add(ParameterHelper.CreateParameter("ConveyorLaneID", SqlDbType.Int, ParameterDirection.InputOutput, ConveyorLaneID))
			Parameters.Add(ParameterHelper.CreateParameter("IsError", SqlDbType.Bit, ParameterDirection.Input, IsError))
			Parameters.Add(ParameterHelper.CreateParameter("IsOtherOutput", SqlDbType.Bit, ParameterDirection.Input, IsOtherOutput))
			Parameters.Add(ParameterHelper.CreateParameter("IsOtherOwner", SqlDbType.Bit, ParameterDirection.Input, IsOtherOwner))
			Parameters.Add(ParameterHelper.CreateParameter("IsWorkReqAtCheckIn", SqlDbType.Bit, ParameterDirection.Input, IsWorkReqAtCheckIn))
			Parameters.Add(ParameterHelper.CreateParameter("IsUnknownOwner", SqlDbType.Bit, ParameterDirection.Input, IsUnknownOwner))
			Parameters.Add(ParameterHelper.CreateParameter("IsDisposal", SqlDbType.Bit, ParameterDirection.Input, IsDisposal))
			Parameters.Add(ParameterHelper.CreateParameter("IsForeignAssetOrUnknown", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetOrUnknown))
			Parameters.Add(ParameterHelper.CreateParameter("IsQuarantineOrStorage", SqlDbType.Bit, ParameterDirection.Input, IsQuarantineOrStorage))
			Parameters.Add(ParameterHelper.CreateParameter("IsTriageRefubishment", SqlDbType.Bit, ParameterDirection.Input, IsTriageRefubishment))

			Dim pr As New ProcResult
			pr.ProcName = "usp_SaveConveyorLane"
			pr.RootName = "ConveyorLane"
			pr.Parameters = Parameters
			pr.ProcType = Enums.ProcType.SAVE

			APSV.ShowDALHourGlass?.Invoke()

			Dim oConnection As New Connection
			Dim oCommand As SqlCommand
			Dim ProcStartTicks As Long = Date.Now.Ticks

			Try

				If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(oConnection.ConnectionError)
				End If

				oCommand = New SqlCommand
				oCommand.Connection = oConnection.Conn
				oCommand.CommandType = CommandType.StoredProcedure
				oCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveConveyorLane)
				oCommand.CommandText = pr.ProcName
				oCommand.Parameters.AddRange(Parameters.ToArray)

				oCommand.ExecuteNonQuery()

				' The lookup relies on the parameter name ParameterHelper assigns, and a missing
				' ID is raised as an exception so the Catch below marks the save as failed.
				If oCommand.Parameters("@ConveyorLaneID").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for ConveyorLaneID")
				End If

				pr.ReturnValue = CType(oCommand.Parameters("@ConveyorLaneID").Value, Integer?)

                pr.Finalise(UserName, ProcStartTicks, Nothing, Nothing, Nothing, False)

            Catch SQLEx As SqlException
				pr.Finalise(UserName, ProcStartTicks, Nothing, Nothing, SQLEx, False)
			Catch Ex As Exception
				pr.Finalise(UserName, ProcStartTicks, Nothing, Ex, Nothing, False)
			Finally
				' Cache clearing runs whether the save succeeded or failed.
				CacheExpiry.ExpireSaveRelatedCache()
                If oConnection IsNot Nothing Then oConnection.CloseConn()
                oConnection.Dispose()
            End Try

            Return pr

		Finally
			APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

''' <summary>
''' Clears this lane cache and the related check-in, conveyor mode, asset and output caches, so each
''' is refilled from the database on its next read.
''' </summary>
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.AssetCheckIn.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        APSV.DataLayer.ConveyorAsset.CacheItemList.Clear()
        APSV.DataLayer.ConveyorAsset_List.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLane.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLane_List.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
    End Sub

End Class

''' <summary>
''' Cache entry carrying the lane ID, which both keys the cache lookup and feeds the procedure
''' parameter.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ConveyorLaneID As Integer?

	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			' Builds a new list and parameter on each read, so repeated use never shares
			' SqlParameter instances between commands.
			Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("ConveyorLaneID", SqlDbType.Int, ParameterDirection.Input, ConveyorLaneID)}
		End Get
	End Property

	''' <summary>
	''' Returns a separate list holding the same parameters that SQLParameters builds.
	''' </summary>
	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)
			params.AddRange(SQLParameters)
			Return params
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub New(ConveyorLaneID? As Integer)
		Me.ConveyorLaneID = ConveyorLaneID
	End Sub

End Class

End Namespace

Namespace Silos.ConveyorLane
''' <summary>
''' Column-name constants in the same form other silos' Fields modules use when reading result rows
''' with Field(Of T).
''' </summary>
Public Module Fields
	Public CONVEYORLANEID As String = "CONVEYORLANEID"
	Public LANENO As String = "LANENO"
	Public ISERROR As String = "ISERROR"
	Public ISOTHEROUTPUT As String = "ISOTHEROUTPUT"
	Public ISOTHEROWNER As String = "ISOTHEROWNER"
	Public ISWORKREQATCHECKIN As String = "ISWORKREQATCHECKIN"
	Public ISUNKNOWNOWNER As String = "ISUNKNOWNOWNER"
	Public ISDISPOSAL As String = "ISDISPOSAL"
	Public ISFOREIGNASSETORUNKNOWN As String = "ISFOREIGNASSETORUNKNOWN"
	Public ISQUARANTINEORSTORAGE As String = "ISQUARANTINEORSTORAGE"
	Public ISTRIAGEREFUBISHMENT As String = "ISTRIAGEREFUBISHMENT"
	Public ISTHN As String = "ISTHN"

End Module
End Namespace

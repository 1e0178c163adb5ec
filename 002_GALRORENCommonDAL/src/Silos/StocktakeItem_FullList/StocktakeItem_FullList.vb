' Serves the stocktake item full list from usp_GetStocktakeItem_FullList through an in-memory
' cache of result tables. API.Get first drops expired CacheItem entries, then looks for a cached
' entry whose key equals the request or is broader than it. On a miss it runs the procedure with
' CacheItem.SQLParameters, trims the table to the configured row limit and stores the new entry.
' On both paths CacheItem.ApplyLinq then narrows the cached table to the requested filters using
' the column names in Fields and returns a new CacheItem, leaving the cached table unfiltered.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeItem_FullList
''' <summary>
''' Column names of the procedure's result set. ApplyLinq reads the location, parent name, status
''' and pending columns by these names, so each value must match the returned column name exactly or
''' Field throws.
''' </summary>
Public Module Fields
Public ADDEDDATETIME As String = "ADDEDDATETIME"
Public COMPOSITESTOCKTAKEITEMID As String = "COMPOSITESTOCKTAKEITEMID"
Public DISPATCHPALLETSTOCKLOCATIONID As String = "DISPATCHPALLETSTOCKLOCATIONID"
Public HANDLINGUNITSTOCKLOCATIONID As String = "HANDLINGUNITSTOCKLOCATIONID"
Public ISCURRENTUSER As String = "ISCURRENTUSER"
Public ISRECENT As String = "ISRECENT"
Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
Public STOCKTAKEITEMID As String = "STOCKTAKEITEMID"
Public STOCKTAKEITEMSTATUSNAME As String = "STOCKTAKEITEMSTATUSNAME"
Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
Public ADDEDBYUSERINITIALS As String = "ADDEDBYUSERINITIALS"
Public PARENTHANDLINGUNITSTOCKLOCATIONNAME As String = "PARENTHANDLINGUNITSTOCKLOCATIONNAME"
Public STOCKLOCATIONTYPENAME As String = "STOCKLOCATIONTYPENAME"
Public EXPECTEDSTOCKLOCATIONSTOCKLOCATIONFULLNAME As String = "EXPECTEDSTOCKLOCATIONSTOCKLOCATIONFULLNAME"
Public ISHANDLINGUNIT As String = "ISHANDLINGUNIT"
Public ISNOTDELIVERYPALLET As String = "ISNOTDELIVERYPALLET"
Public ISSTOCKCAGE As String = "ISSTOCKCAGE"
Public ISDISPATCHPALLET As String = "ISDISPATCHPALLET"
Public CANBEDELETED As String = "CANBEDELETED"
Public STOCKTAKEITEMSTATUSID As String = "STOCKTAKEITEMSTATUSID"
Public STOCKTAKEID As String = "STOCKTAKEID"
Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
Public ISALLNOTPENDING As String = "ISALLNOTPENDING"
Public ISALLPENDING As String = "ISALLPENDING"

End Module

Public Class API

    ''' <summary>
    ''' Supplies server, database and login on every cache miss; cache hits never open a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Cache shared by every Get call on this instance; BlockingCollection lets entries be taken
    ''' and re-added while other threads use it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeItem_FullList"
    
    ''' <summary>
    ''' Counts matches rather than testing for any, so two entries with the same id (both created in
    ''' the same clock tick) report False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    
    Public Function [Get](Optional IsCurrentUser As Boolean = False,
                          Optional IsRecent As Boolean = False,
                          Optional StocktakeStockLocationID As Integer? = Nothing,
                          Optional ParentHandlingUnitStockLocationName As String = Nothing,
                          Optional StocktakeItemStatusID As Integer? = Nothing,
                          Optional StocktakeID As Integer? = Nothing,
                          Optional IsAllNotPending As Boolean = False,
                          Optional IsAllPending As Boolean = False) As CacheItem
        ' Starts as the request key; on a cache hit it is replaced by the cached entry, so later
        ' steps see that entry's broader key and data.
        Dim NewCacheItem As New CacheItem(IsCurrentUser, IsRecent, StocktakeStockLocationID, ParentHandlingUnitStockLocationName, StocktakeItemStatusID, StocktakeID, IsAllNotPending, IsAllPending)

        NewCacheItem.ProcName = "usp_GetStocktakeItem_FullList"
        NewCacheItem.RootName = "StocktakeItem_FullList"
        NewCacheItem.RootDisplayName = "StocktakeItem_FullList"

        Dim FolderName As String = Nothing

        ' Recorded on every call, whether it is served from cache or from the database.
        APSV.LastActivityDateTime = DateTime.Now

        ' The Finally hides the hourglass on every way out of Get, including cache hits and failed
        ' queries.
        Try
            'remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Count is read once before the loop, so each entry present at the start is taken
                ' once. Live entries go back into the collection and expired ones are dropped by
                ' not being re-added.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            'get latest non-expired cache item
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated entry lacks rows beyond the limit, so filtering it further could
                ' silently miss data. It therefore serves only a request whose every key value is
                ' identical, and is skipped otherwise.
                If item.IsMaxRows = True Then
                    If GeneralHelpers.ExactMatch(item.IsCurrentUser, IsCurrentUser) AndAlso
                       GeneralHelpers.ExactMatch(item.IsRecent, IsRecent) AndAlso
                       GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID) AndAlso
                       GeneralHelpers.ExactMatch(item.ParentHandlingUnitStockLocationName, ParentHandlingUnitStockLocationName) AndAlso
                       GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID) AndAlso
                       GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) AndAlso
                       GeneralHelpers.ExactMatch(item.IsAllNotPending, IsAllNotPending) AndAlso
                       GeneralHelpers.ExactMatch(item.IsAllPending, IsAllPending) Then
                        NewCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                ' An untruncated entry serves a request when the user, recent and stocktake keys
                ' are equal and each optional filter on the entry is unset or equal. Example: an
                ' entry cached with no StocktakeStockLocationID and IsAllPending False serves a
                ' request for location 12 with IsAllPending True, and ApplyLinq narrows it. An
                ' entry cached with IsAllPending True cannot serve a request with False.
                If item.IsCurrentUser = IsCurrentUser AndAlso item.IsRecent = IsRecent AndAlso
                        (Not item.StocktakeStockLocationID.HasValue OrElse GeneralHelpers.ExactMatch(item.StocktakeStockLocationID, StocktakeStockLocationID)) AndAlso
                        (item.ParentHandlingUnitStockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(item.ParentHandlingUnitStockLocationName, ParentHandlingUnitStockLocationName)) AndAlso
                        (Not item.StocktakeItemStatusID.HasValue OrElse GeneralHelpers.ExactMatch(item.StocktakeItemStatusID, StocktakeItemStatusID)) AndAlso
                        GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) AndAlso
                        (Not item.IsAllNotPending OrElse item.IsAllNotPending = IsAllNotPending) AndAlso
                        (Not item.IsAllPending OrElse item.IsAllPending = IsAllPending) Then

                    NewCacheItem = item
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when the loop found no usable entry.
            If NewCacheItem.MasterData Is Nothing Then

                ' The clock tick count serves as the entry id that CacheExists looks up.
                NewCacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row limit are read per call, so configuration changes apply
                ' to the next cache miss.
                NewCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeItem_FullList)
                NewCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeItem_FullList)
                NewCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeItem_FullList)

                Dim dbConnection As New GALROREN.Common.DAL.Framework.Connection
                Dim dbCommand As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim threadId As Long = DateTime.Now.Ticks

                NewCacheItem.Parameters = NewCacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an ordinary Exception, so it reaches the general Catch
                    ' and is recorded through Finalise like any query failure.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    dbCommand = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = NewCacheItem.QueryTimeout,
                        .CommandText = NewCacheItem.ProcName
                    }

                    dbCommand.Parameters.AddRange(NewCacheItem.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = dbCommand

                    dt.BeginLoadData()
                    dataAdapter.Fill(dt)
                    dt.EndLoadData()

                    Dim recordCount As Integer = dt.Rows.Count
                    ' With no configured limit this is Nothing, and the If below treats it as
                    ' false. Example: limit 500 and 620 rows gives True; 500 rows gives False.
                    Dim rowsExceeded As Boolean? = If(Not NewCacheItem.MaxRows.HasValue, Nothing, (recordCount > NewCacheItem.MaxRows.Value))

                    If rowsExceeded = True Then
                        NewCacheItem.IsMaxRows = True
                        ' Keeps the first MaxRows rows in the order the procedure returned them,
                        ' and IsMaxRows marks the entry so only identical requests reuse it.
                        dt = dt.AsEnumerable.Take(NewCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    NewCacheItem.MasterData = dt

                    ' The entry is cached only after a successful fill, so a failed query leaves
                    ' nothing behind for later calls to match.
                    CacheItemList.Add(NewCacheItem)
                    NewCacheItem.Finalise(FolderName, threadId, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors go into different Finalise arguments, so callers
                    ' can tell database failures from the rest.
                    NewCacheItem.Finalise(FolderName, threadId, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    NewCacheItem.Finalise(FolderName, threadId, Nothing, ex, Nothing, False)
                Finally
                    If dbConnection IsNot Nothing Then
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' A failed entry is returned as is, without filtering or the row-limit hook, so
                ' the caller sees its Success flag and recorded error.
                If Not NewCacheItem.Success Then
                    Return NewCacheItem
                End If

            End If

            ' Raised for fresh and cached truncated entries alike, so every caller reading a
            ' trimmed table is told about it.
            If NewCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(NewCacheItem)
            End If

            ' Passes only the optional filters; the user, recent and stocktake keys already match
            ' exactly.
            Return NewCacheItem.ApplyLinq(StocktakeStockLocationID, ParentHandlingUnitStockLocationName, StocktakeItemStatusID, IsAllNotPending, IsAllPending)
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    
End Class

Public Class CacheExpiry
    
End Class

''' <summary>
''' Request key plus result table. The eight key properties decide cache matching in API.Get and
''' supply both the procedure parameters and the ApplyLinq filters.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    
    Public Property IsCurrentUser As Boolean
    Public Property IsRecent As Boolean
    Public Property StocktakeStockLocationID As Integer?
    Public Property ParentHandlingUnitStockLocationName As String
    Public Property StocktakeItemStatusID As Integer?
    Public Property StocktakeID As Integer?
    Public Property IsAllNotPending As Boolean
    Public Property IsAllPending As Boolean
    
    ''' <summary>
    ''' Builds a new list on each read from the current key values, in the order and with the SQL
    ''' types the procedure is called with.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                        ParameterHelper.CreateParameter("IsCurrentUser", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsCurrentUser),
                        ParameterHelper.CreateParameter("IsRecent", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsRecent),
                        ParameterHelper.CreateParameter("StocktakeStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, StocktakeStockLocationID),
                        ParameterHelper.CreateParameter("ParentHandlingUnitStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, ParentHandlingUnitStockLocationName),
                        ParameterHelper.CreateParameter("StocktakeItemStatusID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, StocktakeItemStatusID),
                        ParameterHelper.CreateParameter("StocktakeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, StocktakeID),
                        ParameterHelper.CreateParameter("IsAllNotPending", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsAllNotPending),
                        ParameterHelper.CreateParameter("IsAllPending", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsAllPending)
                    }
        End Get
    End Property
    
    ''' <summary>
    ''' Copies SQLParameters into a separate list, so adding to it does not change what is sent to
    ''' the procedure.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim list As New List(Of SqlParameter)
            list.AddRange(SQLParameters)
            Return list
        End Get
    End Property
    
    Public Sub New()
    End Sub
    
    Public Sub New(IsCurrentUser As Boolean, IsRecent As Boolean, StocktakeStockLocationID As Integer?, ParentHandlingUnitStockLocationName As String, StocktakeItemStatusID As Integer?, StocktakeID As Integer?, IsAllNotPending As Boolean, IsAllPending As Boolean)
        Me.IsCurrentUser = IsCurrentUser
        Me.IsRecent = IsRecent
        Me.StocktakeStockLocationID = StocktakeStockLocationID
        Me.ParentHandlingUnitStockLocationName = ParentHandlingUnitStockLocationName
        Me.StocktakeItemStatusID = StocktakeItemStatusID
        Me.StocktakeID = StocktakeID
        Me.IsAllNotPending = IsAllNotPending
        Me.IsAllPending = IsAllPending
    End Sub
    
    Public Function ApplyLinq(StocktakeStockLocationID As Integer?, ParentHandlingUnitStockLocationName As String, StocktakeItemStatusID As Integer?, IsAllNotPending As Boolean, IsAllPending As Boolean) As CacheItem
        ' Starts from this entry's key, then overwrites the optional filters with the requested
        ' ones, so the result describes what the caller asked for rather than the broader cached
        ' query.
        Dim result As CacheItem = New CacheItem(IsCurrentUser, IsRecent, Me.StocktakeStockLocationID, Me.ParentHandlingUnitStockLocationName, Me.StocktakeItemStatusID, StocktakeID, Me.IsAllNotPending, Me.IsAllPending)

        result.StocktakeStockLocationID = StocktakeStockLocationID
        result.ParentHandlingUnitStockLocationName = ParentHandlingUnitStockLocationName
        result.StocktakeItemStatusID = StocktakeItemStatusID
        result.IsAllNotPending = IsAllNotPending
        result.IsAllPending = IsAllPending
        ' Bookkeeping is copied so the returned item reports the cached entry's id, expiry and
        ' truncation state.
        result.CacheItemID = CacheItemID
        result.CacheExpiryMins = CacheExpiryMins
        result.ExpiryDateTime = ExpiryDateTime
        result.ProcName = ProcName
        result.RootName = RootName
        result.RootDisplayName = RootDisplayName
        result.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' A row is kept when each requested filter passes. An unset id matches all rows,
                ' while an id compared with a null column yields Nothing and drops the row. The
                ' parent name is compared case-insensitively with a null column treated as empty.
                ' A pending flag set to True requires the matching column to be True, while False
                ' skips that test. ToList runs the query here, so cast errors such as a null
                ' pending column surface inside this Try.
                rows = MasterData.AsEnumerable().Where(
                    Function(row) (Not result.StocktakeStockLocationID.HasValue OrElse result.StocktakeStockLocationID = row.Field(Of Integer?)(Fields.STOCKTAKESTOCKLOCATIONID)) AndAlso
                                  If(result.ParentHandlingUnitStockLocationName Is Nothing, True, (If(row.Field(Of String)(Fields.PARENTHANDLINGUNITSTOCKLOCATIONNAME), "")).ToUpper = result.ParentHandlingUnitStockLocationName.ToUpper) AndAlso
                                  (Not result.StocktakeItemStatusID.HasValue OrElse result.StocktakeItemStatusID = row.Field(Of Integer?)(Fields.STOCKTAKEITEMSTATUSID)) AndAlso
                                  If(result.IsAllNotPending, If(result.IsAllNotPending AndAlso row.Field(Of Boolean)(Fields.ISALLNOTPENDING), True, False), True) AndAlso
                                  If(result.IsAllPending, If(result.IsAllPending AndAlso row.Field(Of Boolean)(Fields.ISALLPENDING), True, False), True)
                ).Select(Function(row) row).ToList()
            Catch ex As Exception
                ' Wraps the error so the message names this list while keeping the original as the
                ' inner exception.
                Throw New Exception("Linq filtering exception for StocktakeItem_FullList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty match uses Clone instead,
            ' giving a table with the same columns and no rows.
            If Not rows Is Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable
            Else
                result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates columns and rows, so changes to the returned table never reach the
            ' cached MasterData.
            result.MasterData = MasterData.Copy
        End If

        Return result
    End Function
    
End Class
End Namespace

' Returns pick list rows from usp_GetPickList_List, served from an in-memory cache where possible.
' Get first drops expired entries from CacheItemList, then scans the rest, latest expiry first,
' for one that can answer the request. If none can, it queries the database, trims the rows to the
' configured MaxRows and caches the result. A truncated entry is reused only for an identical
' request, while a complete entry may stand in for requests that differ in the four location ID
' filters. Every successful result is finally passed through ApplyLinq with those four IDs.
Option Explicit On
Option Strict On

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickList_List
''' <summary>
''' Data Access Layer (DAL) for the view [usp_GetPickList_List]
''' </summary>
Partial Public Class API

#Region " Properties "

    ''' <summary>
    ''' Server, database and login used for every connection Get opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe collection with first-in, first-out order by default; Get purges, searches and
    ''' appends to it, and the confirm process's ExpireProcessRelatedCache clears it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PickList_List"

#End Region

#Region " Methods "

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional ByVal FromLocationID As Integer? = Nothing,
        Optional ByVal ToLocationID As Integer? = Nothing,
        Optional ByVal PickListRef As String = Nothing,
        Optional ByVal DateFrom As Date? = Nothing,
        Optional ByVal DateTo As Date? = Nothing,
        Optional ByVal FilterHandlingUnitStockLocationName As String = Nothing,
        Optional ByVal FilterStockCageStockLocationName As String = Nothing,
        Optional ByVal FromStockLocationID As Integer? = Nothing,
        Optional ByVal ToStockLocationID As Integer? = Nothing,
        Optional ByVal FilterPickListStatusID As Integer? = Nothing,
        Optional ByVal FilterDispatchPalletStockLocationName As String = Nothing,
        Optional ByVal FilterDeliveryPalletStockLocationName As String = Nothing) As CacheItem

        ' Starts as an empty request item holding the arguments; a cache hit replaces it, so
        ' afterwards it is either a cached entry or the new one about to be filled.
        Dim _ReturnItem As New CacheItem(
            FromLocationID,
            ToLocationID,
            PickListRef,
            DateFrom,
            DateTo,
            FilterHandlingUnitStockLocationName,
            FilterStockCageStockLocationName,
            FromStockLocationID,
            ToStockLocationID,
            FilterPickListStatusID,
            FilterDispatchPalletStockLocationName,
            FilterDeliveryPalletStockLocationName
        ) With {.ProcName = "usp_GetPickList_List", .RootName = "PickList_List", .RootDisplayName = "PickList_List"}

        ' This code is not generated, because it is determined by SQL object [view].[vw_GetPickList_List]
        Dim _QueryResult As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            ' Expire master data where applicable
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' Each pass removes one item and re-adds it only if it has not expired; with queue
                ' order every item is seen once and expired ones are dropped. The count is read
                ' once when the loop starts. Example: three items, one with ExpiryDateTime in the
                ' past, leave two.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Check if there is a cached version available for minimum rows data to use:
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry holds only the first MaxRows rows, so it is reused only when
                ' every argument matches exactly; filtering a cut-off set for a narrower request
                ' could miss rows beyond the cut.
                If cachedItem.IsMaxRows Then
                    If cachedItem.FromLocationID.ExactMatch(FromLocationID) _
                        AndAlso cachedItem.ToLocationID.ExactMatch(ToLocationID) _
                        AndAlso cachedItem.PickListRef.ExactMatch(PickListRef) _
                        AndAlso cachedItem.DateFrom.ExactMatch(DateFrom) _
                        AndAlso cachedItem.DateTo.ExactMatch(DateTo) _
                        AndAlso cachedItem.FilterHandlingUnitStockLocationName.ExactMatch(FilterHandlingUnitStockLocationName) _
                        AndAlso cachedItem.FilterStockCageStockLocationName.ExactMatch(FilterStockCageStockLocationName) _
                        AndAlso cachedItem.FromStockLocationID.ExactMatch(FromStockLocationID) _
                        AndAlso cachedItem.ToStockLocationID.ExactMatch(ToStockLocationID) _
                        AndAlso cachedItem.FilterPickListStatusID.ExactMatch(FilterPickListStatusID) _
                        AndAlso cachedItem.FilterDispatchPalletStockLocationName.ExactMatch(FilterDispatchPalletStockLocationName) _
                        AndAlso cachedItem.FilterDeliveryPalletStockLocationName.ExactMatch(FilterDeliveryPalletStockLocationName) _
                    Then
                        _ReturnItem = cachedItem
                        Exit For
                    End If

                    ' Check if there is a cached version available for exact level of data to use:
                ElseIf (cachedItem.FromLocationID Is Nothing OrElse cachedItem.FromLocationID.ExactMatch(FromLocationID)) _
                    AndAlso (cachedItem.ToLocationID Is Nothing OrElse cachedItem.ToLocationID.ExactMatch(ToLocationID)) _
                    AndAlso cachedItem.PickListRef = PickListRef _
                    AndAlso cachedItem.DateFrom.ExactMatch(DateFrom) _
                    AndAlso cachedItem.DateTo.ExactMatch(DateTo) _
                    AndAlso cachedItem.FilterHandlingUnitStockLocationName = FilterHandlingUnitStockLocationName _
                    AndAlso cachedItem.FilterStockCageStockLocationName = FilterStockCageStockLocationName _
                    AndAlso (cachedItem.FromStockLocationID Is Nothing OrElse cachedItem.FromStockLocationID.ExactMatch(FromStockLocationID)) _
                    AndAlso (cachedItem.ToStockLocationID Is Nothing OrElse cachedItem.ToStockLocationID.ExactMatch(ToStockLocationID)) _
                    AndAlso cachedItem.FilterPickListStatusID.ExactMatch(FilterPickListStatusID) _
                    AndAlso cachedItem.FilterDispatchPalletStockLocationName = FilterDispatchPalletStockLocationName _
                    AndAlso cachedItem.FilterDeliveryPalletStockLocationName = FilterDeliveryPalletStockLocationName _
                Then
                    ' A complete entry matches when the text filters are equal, dates and status
                    ' match exactly, and each of the four location IDs is equal or was Nothing in
                    ' the cached request. Example: an entry cached with FromLocationID Nothing
                    ' answers a request for FromLocationID 5, and that 5 is then passed to
                    ' ApplyLinq.
                    _ReturnItem = cachedItem
                    Exit For
                End If
            Next

            ' Entries are added to the cache only after MasterData is set, so Nothing here means
            ' there was no cache hit.
            If _ReturnItem.MasterData Is Nothing Then
                ' No cache found - retrieve master data
                _ReturnItem.CacheItemID = Date.Now.Ticks

                ' Set the query timeout
                _ReturnItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPickList_List)

                ' Set the cache expiry
                _ReturnItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPickList_List)

                ' Set the max row data limit if applicable
                _ReturnItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPickList_List)

                ' Create connection from current user
                Dim _SQLConn As New Framework.Connection

                ' Create command
                Dim _SqlCmd As SqlCommand

                ' Create data adapter
                Dim _SqlDa As New SqlDataAdapter

                ' Create the return data table
                Dim _ReturnDT As New DataTable

                ' Create object to count query duration
                Dim _startTicks As Long = Date.Now.Ticks

                ' Create parameters
                _ReturnItem.Parameters = _ReturnItem.SQLParameters

                Try
                    ' The hourglass is shown only on this database path, yet the outer Finally
                    ' hides it on every call, cache hits included.
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                    ' Open connection
                    If Not _SQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open is thrown so the generic Catch records it on the item
                        ' through Finalise.
                        Throw New Exception(_SQLConn.ConnectionError)
                    End If

                    ' Create the SQL command object
                    _SqlCmd = New SqlCommand With {
                        .Connection = _SQLConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = _ReturnItem.QueryTimeout,
                        .CommandText = _ReturnItem.ProcName
                    }

                    ' Add parameters to the command object
                    _SqlCmd.Parameters.AddRange(_ReturnItem.SQLParameters.ToArray)

                    ' Add SQL command object to the data adapter
                    _SqlDa.SelectCommand = _SqlCmd

                    ' Call the begin load data
                    _ReturnDT.BeginLoadData()

                    ' Fill the the data table from the data adapter
                    _SqlDa.Fill(_ReturnDT)

                    ' Call the end load data
                    _ReturnDT.EndLoadData()

                    ' Determine if data set is incomplete
                    If _ReturnDT.Rows.Count() > _ReturnItem.MaxRows Then
                        ' MaxRows is nullable; when it is Nothing the comparison yields Nothing
                        ' and no trimming happens. Example: MaxRows 500 and 501 rows fetched sets
                        ' IsMaxRows and keeps only the first 500 rows.
                        _ReturnItem.IsMaxRows = True
                        _ReturnDT = _ReturnDT.AsEnumerable.Take(_ReturnItem.MaxRows.Value).CopyToDataTable()
                    End If

                    ' Add the completed list of data rows to the master data object
                    _ReturnItem.MasterData = _ReturnDT

                    ' Add master data to cache
                    CacheItemList.Add(_ReturnItem)

                    ' Completed successfully, log any stats
                    _ReturnItem.Finalise(_QueryResult, _startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' Completed with error, log any stats
                    _ReturnItem.Finalise(_QueryResult, _startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    ' Completed with error, log any stats
                    _ReturnItem.Finalise(_QueryResult, _startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Close connection
                    If _SQLConn IsNot Nothing Then
                        _SQLConn.CloseConn()
                    End If
                    _SQLConn.Dispose()
                    _SqlDa.Dispose()
                End Try

                ' Only the success path added the item to the cache, so a failed query is returned
                ' as is, without ApplyLinq or the max-rows handler, and is never reused.
                If Not _ReturnItem.Success Then
                    Return _ReturnItem
                End If
            End If

            If _ReturnItem.IsMaxRows Then
                ' Runs for both freshly fetched and cached truncated results, so the caller is
                ' told about incomplete data on every such call.
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(_ReturnItem)
            End If

            ' Only the four location IDs are passed, the same filters a complete cached entry may
            ' have left as Nothing.
            Return _ReturnItem.ApplyLinq(
                FromLocationID,
                ToLocationID,
                FromStockLocationID,
                ToStockLocationID
            )

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

#End Region


' <summary>
' Data Access Layer (DAL) for the view [usp_GetPickList_List]
' </summary>

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id; a freshly fetched item takes its
            ' CacheItemID from Date.Now.Ticks.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

End Class

End Namespace

' Serves the stock cage list for dispatch order stock locations from an in-memory cache, and runs
' the stored procedure only when no unexpired cached result can answer the request. API.Get first
' drops expired entries. It then looks for a cached result fetched with the same or broader
' parameters; if none is found, it fills a DataTable from the procedure, trims it to the
' configured row limit and stores it. Every successful result passes through CacheItem.ApplyLinq,
' which narrows the cached table by the requested asset flag and location onto a new CacheItem,
' leaving the stored entry untouched. Fields holds the result column names the filter reads.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DispatchOrderStockLocation_StockCageList
    ''' <summary>
    ''' Each API instance owns one cache shared by all its callers, and the credentials given to the
    ''' constructor are used for every database fetch.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DispatchOrderStockLocation_StockCageList"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Gives True only when exactly one entry has this ID, so both a missing ID and
                ' duplicate IDs give False; IDs are clock ticks taken at fetch time.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal DispatchOrderID As Integer? = Nothing, Optional ByVal HasCurrentDispatchOrderAsset As Boolean = False, Optional ByVal LocationID As Integer? = Nothing) As CacheItem

            Dim newCacheItem As New CacheItem(DispatchOrderID, HasCurrentDispatchOrderAsset, LocationID)
            newCacheItem.ProcName = "usp_GetDispatchOrderStockLocation_StockCageList"
            newCacheItem.RootName = "DispatchOrderStockLocation_StockCageList"
            newCacheItem.RootDisplayName = "DispatchOrderStockLocation_StockCageList"
            Dim pid As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try

                ' Rotates the collection once: each item is taken out and put back only if it has
                ' not yet expired, so after Count passes only live entries remain.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next
                ' The entry with the latest expiry is tried first, and the first match ends the
                ' search.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry holds only part of the procedure's rows, so filtering it
                    ' further could miss rows; it is reused only when all three parameters match
                    ' exactly.
                    If cachedItem.IsMaxRows Then
                        ' We have detected that the data set is too big.
                        ' Check if the parameters for this get match the current cache parameters.
                        If GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) AndAlso
                         GeneralHelpers.ExactMatch(cachedItem.HasCurrentDispatchOrderAsset, HasCurrentDispatchOrderAsset) AndAlso
                         GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
                            ' We have a match. Use this cache item as the new cache item, in order to apply the Linq event.
                            newCacheItem = cachedItem
                            Exit For
                        End If
                    Else
                        ' A full entry can answer a narrower request. Example: cached (5, False,
                        ' Nothing) serves a request for (5, True, 7), and ApplyLinq keeps only
                        ' rows with a current asset at location 7. Cached (5, True, Nothing)
                        ' cannot serve (5, False, Nothing), because rows without the asset were
                        ' never fetched.
                        If GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) Then
                            If Not cachedItem.HasCurrentDispatchOrderAsset OrElse
                                cachedItem.HasCurrentDispatchOrderAsset = HasCurrentDispatchOrderAsset Then
                                If Not cachedItem.LocationID.HasValue OrElse
                                   GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
                                    newCacheItem = cachedItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' Still Nothing means no cache entry matched, so the item built from this request
                ' is fetched from the database and stored.
                If newCacheItem.MasterData Is Nothing Then

                    newCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are per-procedure settings looked up
                    ' from the data layer.
                    newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageList)

                    newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageList)
                    newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageList)

                    Dim conn As New Connection
                    Dim command As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim proc_cache As New DataTable
                    Dim id As Long = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list kept
                    ' on the item and the one added to the command are separate instances; a
                    ' SqlParameter can belong to only one command's collection.
                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception, so it reaches Finalise
                        ' through the general catch like any other error.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Retrieve proc data.
                        command = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = newCacheItem.QueryTimeout,
                                .CommandText = newCacheItem.ProcName
                            }

                        command.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = command
                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraint checks while Fill loads the rows.
                        proc_cache.BeginLoadData()
                        adapter.Fill(proc_cache)
                        proc_cache.EndLoadData()

                        ' Check whether the data set is too big. Trim if necessary.
                        ' Cannot use TAKE on data tables - must convert to row enumerable collection.
                        Dim RowCount As Integer
                        RowCount = proc_cache.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are
                        ' kept and IsMaxRows is set, which limits later reuse to exact parameter
                        ' matches.
                        If RowCount > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            proc_cache = proc_cache.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' Cache
                        newCacheItem.MasterData = proc_cache
                        ' The unfiltered, possibly trimmed table is what gets cached, so later
                        ' requests with narrower parameters can be served from it.
                        CacheItemList.Add(newCacheItem)

                        newCacheItem.Finalise(pid, id)

                    Catch sq As SqlException

                        ' SQL errors reach Finalise in a different argument position from other
                        ' exceptions.
                        newCacheItem.Finalise(pid, id, Nothing, Nothing, sq)

                    Catch ex As Exception

                        newCacheItem.Finalise(pid, id, Nothing, ex)

                    Finally
                        ' The connection and adapter are released on success and on failure alike.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed fetch is returned as it is, without the max-rows handler or
                    ' filtering.
                    If Not newCacheItem.Success Then
                        Return newCacheItem
                    End If

                End If

                ' IsMaxRows is kept on the cache entry, so the handler is raised again whenever a
                ' truncated entry is reused.
                If newCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                ' ApplyLinq returns a new item, so the caller never holds the cached entry itself.
                Return newCacheItem.ApplyLinq(HasCurrentDispatchOrderAsset, LocationID)

            Finally
                ' Runs on every exit from Get, including cache hits and early returns.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' These three request values are sent to the procedure and are also compared against later
        ''' requests to decide whether this entry can be reused.
        ''' </summary>
        Public Property DispatchOrderID As Integer?
        Public Property HasCurrentDispatchOrderAsset As Boolean
        Public Property LocationID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Built anew on each read; nullable IDs are passed to CreateParameter as they are.
                Return New List(Of SqlParameter) From {
                    Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
                    Helpers.ParameterHelper.CreateParameter("HasCurrentDispatchOrderAsset", SqlDbType.Bit, ParameterDirection.Input, HasCurrentDispatchOrderAsset),
                    Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Always holds three entries in this class, so ApplyLinq always takes its filtering
        ''' branch.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

        Public Sub New()
            'Used by Linq Functions
        End Sub

        Public Sub New(DispatchOrderID As Integer?, HasCurrentDispatchOrderAsset As Boolean, LocationID As Integer?)
            Me.DispatchOrderID = DispatchOrderID
            Me.HasCurrentDispatchOrderAsset = HasCurrentDispatchOrderAsset
            Me.LocationID = LocationID
        End Sub

        ''' <summary>
        ''' Creates a new item carrying this entry's metadata plus the requested flag and location,
        ''' then fills it with the matching rows of MasterData.
        ''' </summary>
        Public Function ApplyLinq(HasCurrentDispatchOrderAsset As Boolean, LocationID As Integer?) As CacheItem

            ' The flag and location given to the constructor are replaced just below by the
            ' requested ones.
            Dim NewCacheItem As New CacheItem(DispatchOrderID, Me.HasCurrentDispatchOrderAsset, Me.LocationID)

            NewCacheItem.HasCurrentDispatchOrderAsset = HasCurrentDispatchOrderAsset
            NewCacheItem.LocationID = LocationID
            NewCacheItem.CacheItemID = CacheItemID
            NewCacheItem.CacheExpiryMins = CacheExpiryMins
            NewCacheItem.ExpiryDateTime = ExpiryDateTime
            NewCacheItem.ProcName = ProcName
            NewCacheItem.RootName = RootName
            NewCacheItem.RootDisplayName = RootDisplayName
            NewCacheItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim drc As IEnumerable(Of DataRow)
                Try
                    ' A row passes when the asset flag is not requested or its
                    ' HASCURRENTDISPATCHORDERASSET is true, and when no location is requested or
                    ' its LOCATIONID equals the requested one. ToList forces the query inside the
                    ' Try, so errors reading fields are wrapped there.
                    drc = (From row In MasterData
                          Where (Not NewCacheItem.HasCurrentDispatchOrderAsset OrElse
                                 (NewCacheItem.HasCurrentDispatchOrderAsset AndAlso row.Field(Of Boolean)(Fields.HASCURRENTDISPATCHORDERASSET))) AndAlso
                          If(NewCacheItem.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = NewCacheItem.LocationID)
                          Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for DispatchOrderStockLocation_StockCageList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone
                ' instead, which keeps the columns but holds no rows.
                If drc IsNot Nothing AndAlso drc.Count > 0 Then
                    NewCacheItem.MasterData = drc.CopyToDataTable
                Else
                    'Return a datatable with no rows.
                    NewCacheItem.MasterData = MasterData.Clone
                End If
            Else
                NewCacheItem.MasterData = MasterData.Copy
            End If

            Return NewCacheItem
        End Function
    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ApplyLinq reads HASCURRENTDISPATCHORDERASSET and
    ''' LOCATIONID.
    ''' </summary>
    Public Module Fields
        Public ANOTHERDISPATCHORDERASSETCOUNT As String = "ANOTHERDISPATCHORDERASSETCOUNT"
        Public CURRENTDISPATCHORDERASSETCOUNT As String = "CURRENTDISPATCHORDERASSETCOUNT"
        Public DISPATCHORDERID As String = "DISPATCHORDERID"
        Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
        Public HASCURRENTDISPATCHORDERASSET As String = "HASCURRENTDISPATCHORDERASSET"
        Public ISAVAILABLETOPROCESS As String = "ISAVAILABLETOPROCESS"
        Public ISWHOLESTOCKCAGE As String = "ISWHOLESTOCKCAGE"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public NODISPATCHORDERASSETCOUNT As String = "NODISPATCHORDERASSETCOUNT"
        Public PICKEDMOVEMENTCOUNT As String = "PICKEDMOVEMENTCOUNT"
        Public STOCKCAGELAYERCOUNT As String = "STOCKCAGELAYERCOUNT"
        Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
        Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
        Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
        Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module
End Namespace

' Serves Stocktake_SimpleList requests from an in-memory cache and falls back to the
' usp_GetStocktake_SimpleList stored procedure when no cached entry fits. Get first drops expired
' entries, then looks for a reusable entry keyed on LocationID and StocktakeTypeID. On a miss it
' opens a connection with the stored credentials, fills a table, caps it at the configured row
' limit and adds it to the cache. Successful paths end in CacheItem.ApplyLinq, which returns a
' filtered copy so a request does not change cached tables. Hourglass callbacks on APSV wrap the
' work, and the hide callback runs even on early return.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Stocktake_SimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials 'Allows for multiple database connections
    ''' <summary>
    ''' Shared by every call on this instance. Because no backing collection is given,
    ''' BlockingCollection uses a ConcurrentQueue, so TryTake removes the oldest-added item and Add
    ''' appends at the back.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Stocktake_SimpleList"
    ''' <summary>
    ''' True only when exactly one cached entry has the given ID; no entry and duplicate IDs both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean 'this could be used within the procs to see if the cache exists
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional LocationID As Integer? = Nothing,
                                   Optional StocktakeTypeID As Integer? = Nothing) As CacheItem
        ' Starts as the request key with no MasterData. A cache hit replaces it with the cached
        ' entry, and a MasterData that is still null later signals a miss.
        Dim networkItem As New CacheItem(LocationID, StocktakeTypeID) With {.ProcName = "usp_GetStocktake_SimpleList",
                                                                  .RootName = "Stocktake_SimpleList",
                                                                  .RootDisplayName = "Stocktake_SimpleList"}
        Dim errorFolder As String = Nothing


        APSV.LastActivityDateTime = DateTime.Now
        Try
            'handle out of date caches
            For i As Integer = 1 To CacheItemList.Count
                Dim takeItem As CacheItem = Nothing
                ' Runs once for each item counted at the start. Each item is taken from the front
                ' and re-added at the back only if its expiry is still in the future, so expired
                ' entries are dropped and live ones keep their order.
                If CacheItemList.TryTake(takeItem) AndAlso takeItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takeItem)
            Next

            ' Entries with the latest expiry are tried first, so that entry wins when several
            ' qualify.
            Dim results As IEnumerable(Of CacheItem) = (From item In CacheItemList
                                                        Order By item.ExpiryDateTime Descending)

            'Compile the results
            For Each cachedItem In results
                If cachedItem.IsMaxRows Then 'This cache item is maxrows - it must match our params exactly to be used
                    ' A truncated entry holds only part of the data, so it is reused only when
                    ' both keys match exactly; any narrower filtering of it could miss rows.
                    If Not GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) OrElse Not GeneralHelpers.ExactMatch(cachedItem.StocktakeTypeID, StocktakeTypeID) Then
                        Continue For
                    End If

                    networkItem = cachedItem
                    Exit For
                Else 'This item is not MAXROWS - use closest match if possible
                    ' LocationID is a cache key and must match; only StocktakeTypeID can be
                    ' narrowed afterwards in memory.
                    If GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then
                        ' Example: for LocationID 5 and StocktakeTypeID 2, a full entry cached as
                        ' (5, Nothing) is reused and ApplyLinq later keeps only type 2 rows, while
                        ' one cached as (5, 3) is skipped.
                        If cachedItem.StocktakeTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.StocktakeTypeID, StocktakeTypeID) Then
                            networkItem = cachedItem
                            Exit For
                        End If
                    End If
                End If
            Next

            'If no match then create a new entry in the cache
            If networkItem.MasterData Is Nothing Then
                ' The tick count gives the new entry an ID that CacheExists can look up; ErrNum
                ' below is taken from ticks the same way and passed to Finalise.
                networkItem.CacheItemID = DateTime.Now.Ticks
                networkItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktake_SimpleList)
                networkItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktake_SimpleList)
                ' Timeout, expiry and row cap come from per-procedure settings in APSV.DataLayer.
                networkItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktake_SimpleList)

                Dim dbConn As New Connection
                Dim dbcmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim ds As New DataTable
                Dim ErrNum = DateTime.Now.Ticks

                networkItem.Parameters = networkItem.SQLParameters 'Once we go to the database we have to use all parameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A False return from OpenConn is turned into an exception carrying
                    ' ConnectionError, so it reaches the general catch below.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    dbcmd = New SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = networkItem.QueryTimeout, .CommandText = networkItem.ProcName}
                    dbcmd.Parameters.AddRange(networkItem.SQLParameters.ToArray())

                    da.SelectCommand = dbcmd

                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill loads rows; EndLoadData restores them.
                    ds.BeginLoadData()
                    da.Fill(ds)
                    ds.EndLoadData()

                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are kept
                    ' and the entry is flagged, which limits later reuse to exact key matches.
                    If ds.Rows.Count > networkItem.MaxRows Then
                        networkItem.IsMaxRows = True
                        ds = ds.AsEnumerable.Take(networkItem.MaxRows).CopyToDataTable
                    End If


                    networkItem.MasterData = ds
                    ' The entry joins the cache only after a completed fill; when an exception is
                    ' thrown it is not added.
                    Me.CacheItemList.Add(networkItem)


                    'Flush out log and alert if 20000 error
                    networkItem.Finalise(errorFolder, ErrNum, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    'Log and alert SQL errors.. and then continue operation
                    networkItem.Finalise(errorFolder, ErrNum, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    'Log and alert non-SQL errors.. and then end operation
                    networkItem.Finalise(errorFolder, ErrNum, Nothing, ex, Nothing, False)
                Finally
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                    da.Dispose()
                End Try

                ' When Finalise leaves Success False, the unfiltered item is returned directly,
                ' skipping the row-cap callback and ApplyLinq.
                If networkItem.Success = False Then
                    'Network item has an unhandled exception its exit point
                    Return networkItem
                End If

            End If

            ' Runs for both a fresh truncated load and a reused truncated entry.
            If networkItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(networkItem)

            ' Only StocktakeTypeID is applied in memory, because LocationID was already matched as
            ' part of the cache key.
            Return networkItem.ApplyLinq(StocktakeTypeID)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

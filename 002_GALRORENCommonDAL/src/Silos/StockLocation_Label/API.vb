' Fetches stock-location label rows by calling a stored procedure and keeps the results in an
' in-memory cache matched on StockLocationID. Get first applies the web-user rule and resolves the
' caller's composite user name. It then drops expired items and reuses a cached item whose ID
' matches. Only on a miss does it read the timeout, expiry and row-limit settings, query the
' database, cap the rows and store the new item. Fetches and failures are recorded through
' Finalise, and the outer Finally always hides the hourglass.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_Label
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Shared by every Get call on this instance; only items whose MasterData has been filled are
    ''' ever added.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "StockLocation_Label"

    ''' <summary>
    ''' True only when exactly one item has this CacheItemID; two items created in the same clock
    ''' tick would give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](
Optional StockLocationID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim cacheItemBase As CacheItem
        Dim cacheEntry As New CacheItem(StockLocationID) With {
            .ProcName = "usp_GetStockLocation_Label",
            .RootName = "StockLocation_Label",
            .RootDisplayName = "StockLocation_Label"}
        Dim parentName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' On the web a WebUID is required; without one, the fresh item is finalised with the
            ' last flag set and returned without touching the cache or the database.
            If APSV.IsWeb AndAlso WebUID Is Nothing Then
                cacheEntry.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheEntry
            End If

            ' DAL BEGIN
            ' include the below and pass WebUID to silos which call the intrawebUser silo.

            If WebUID IsNot Nothing Then

                ' Get user
                Dim cacheItemUser As DAL.Framework.CacheItem = APSV.DataLayer.DBUser.Get(WebUID)

                ' Check for results
                If Not cacheItemUser.Success Then
                    ' A failed user lookup hands its extended error message to the item, which is
                    ' returned with no data.
                    cacheEntry.Finalise(parentName, Nothing, cacheItemUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheEntry
                End If

                ' The user's composite name becomes parentName, which is passed to Finalise on
                ' every later outcome of this call.
                parentName = cacheItemUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser.Fields.COMPOSITEUSERNAME)

            End If
            ' DAL END

            ' Remove items which have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Runs Count passes, each taking one item and putting it back only while its
                ' ExpiryDateTime is still in the future, so an item expiring exactly now is
                ' dropped.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Have we already loaded an identical call?
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Both branches apply the same StockLocationID match, capped or not; ordering by
                ' ExpiryDateTime descending means the item that expires last wins.
                If cachedItem.IsMaxRows Then

                    If Not ExactMatch(cachedItem.StockLocationID, StockLocationID) Then
                        Continue For
                    End If

                    cacheEntry = cachedItem

                    Exit For

                Else

                    If ExactMatch(cachedItem.StockLocationID, StockLocationID) Then

                        cacheEntry = cachedItem
                        Exit For

                    End If

                End If
            Next

            ' Cached items always have MasterData, so this block runs only when no match was found
            ' and the fresh item is still in use.
            If cacheEntry.MasterData Is Nothing Then

                ' The current tick count becomes the ID that CacheExists looks up.
                cacheEntry.CacheItemID = DateTime.Now.Ticks

                ' Query Timeout
                cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(20472)

                ' Cache Expiry
                cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(20472)

                ' Max Rows
                cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(20472)

                ' Connect
                Dim dc As New Connection

                ' SQL
                Dim sqlCmd As SqlCommand

                ' Data Adapter
                Dim da As New SqlDataAdapter

                ' Datatable
                Dim dt As New DataTable

                ' Start the clock (for timing SQL requirement).
                Dim start As Long = DateTime.Now.Ticks

                cacheEntry.Parameters = cacheEntry.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed connection is raised as a plain Exception, so the general catch
                    ' records its ConnectionError text.
                    If dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(dc.ConnectionError)
                    End If

                    sqlCmd = New SqlCommand With {
                        .Connection = dc.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheEntry.QueryTimeout,
                        .CommandText = cacheEntry.ProcName
                    }

                    sqlCmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                    da.SelectCommand = sqlCmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim RowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the
                    ' first 500 rows are kept; exactly 500 rows are not capped.
                    If RowCount > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = (From row In dt.AsEnumerable Take cacheEntry.MaxRows).CopyToDataTable()
                    End If

                    cacheEntry.MasterData = dt

                    ' Add to local cache
                    CacheItemList.Add(cacheEntry)

                    ' Close out the cache entry with success and timings.
                    cacheEntry.Finalise(parentName, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, so each is
                    ' recorded in its own slot.
                    cacheEntry.Finalise(parentName, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheEntry.Finalise(parentName, start, Nothing, ex, Nothing, False)
                Finally
                    dc?.CloseConn()
                    dc.Dispose()
                    da.Dispose()
                End Try

                ' Failed items return here before the row-limit handler runs.
                If cacheEntry.Success = False Then Return cacheEntry

            End If

            ' Capped items that come from the cache also raise the handler, not only new fetches.
            If cacheEntry.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            cacheItemBase = cacheEntry

        Finally

            ' Runs on every exit, including the early web and user-lookup returns, although the
            ' hourglass is shown only just before a database query.
            APSV.HideDALHourGlass?.Invoke()

        End Try

        ' Return the cache item
        Return cacheItemBase

    End Function

End Class
End Namespace

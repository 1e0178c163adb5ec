' Returns the stocktake stock location simple list from a stored procedure, through an in-memory
' cache of CacheItem entries. Get first drops expired entries. It then scans the remaining
' entries, latest expiry first, for one whose filters cover the request. On a miss it runs the
' procedure, trims the rows to MaxRows, stores the entry and finalises it. The chosen entry is
' then narrowed to the request by ApplyLinq. Show and hide hourglass callbacks bracket the work,
' and the hide callback runs on every exit.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.StocktakeStockLocation_SimpleList

Public Class API

    ''' <summary>
    ''' These credentials open a new connection on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' All Get calls on this instance share this list.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeStockLocation_SimpleList"

    ''' <summary>
    ''' Returns True only when exactly one entry has the id, so both zero entries and duplicates
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' An integer filter left as Nothing and a flag left False both mean that no restriction is
    ''' applied for that column.
    ''' </summary>
    Public Function [Get] _
                    ( _
                        Optional ByVal StocktakeStockLocationID As Integer? = Nothing, _
                        Optional ByVal StocktakeID As Integer? = Nothing, _
                        Optional ByVal IsInternal As Boolean = False, _
                        Optional ByVal IsNotCompleteOrCancelled As Boolean = False, _
                        Optional ByVal IsStockCageAssetWithReSort As Boolean = False _
                    ) As CacheItem

        ' A fresh entry with no MasterData, which stays the result when no cached entry matches.
        Dim cacheItemToGet As New CacheItem(StocktakeStockLocationID, StocktakeID, IsInternal, IsNotCompleteOrCancelled, IsStockCageAssetWithReSort)

        'DB parameters
        cacheItemToGet.ProcName = "usp_GetStocktakeStockLocation_SimpleList"
        cacheItemToGet.RootName = "StocktakeStockLocation_SimpleList"
        cacheItemToGet.RootDisplayName = "StocktakeStockLocation_SimpleList"

        Dim errorLogID As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            'expire old items
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each original entry is taken once. An entry is
                ' re-added only if its ExpiryDateTime is still in the future, which drops expired
                ' ones.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'try to get the newest cache item that has not expired
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry lacks the rows cut off by MaxRows, so it is reused only when
                ' every parameter matches exactly, null included.
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cachedItem.StocktakeID, StocktakeID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cachedItem.IsInternal, New Boolean?(IsInternal)) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cachedItem.IsNotCompleteOrCancelled, New Boolean?(IsNotCompleteOrCancelled)) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cachedItem.IsStockCageAssetWithReSort, New Boolean?(IsStockCageAssetWithReSort)) Then Continue For
                    cacheItemToGet = cachedItem
                    Exit For
                Else
                    'ignore null filters
                    If cachedItem.StocktakeStockLocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.StocktakeStockLocationID, StocktakeStockLocationID) Then Continue For
                    ' An entry cached without a value holds all rows for that column, so it can
                    ' serve any value. For example, an entry with StocktakeID Nothing serves a
                    ' request for StocktakeID 5, and ApplyLinq narrows the rows later.
                    If cachedItem.StocktakeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.StocktakeID, StocktakeID) Then Continue For
                    'ignore boolean filters if true
                    If cachedItem.IsInternal AndAlso cachedItem.IsInternal <> IsInternal Then Continue For
                    ' A flag cached False is unfiltered and serves both True and False requests. A
                    ' flag cached True serves only True requests.
                    If cachedItem.IsNotCompleteOrCancelled AndAlso cachedItem.IsNotCompleteOrCancelled <> IsNotCompleteOrCancelled Then Continue For
                    If cachedItem.IsStockCageAssetWithReSort AndAlso cachedItem.IsStockCageAssetWithReSort <> IsStockCageAssetWithReSort Then Continue For
                    cacheItemToGet = cachedItem
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached entry was chosen.
            If cacheItemToGet.MasterData Is Nothing Then

                ' Tick counts become entry ids, so two entries created in the same tick would
                ' share an id and make CacheExists return False.
                cacheItemToGet.CacheItemID = DateTime.Now.Ticks
                cacheItemToGet.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_SimpleList)
                cacheItemToGet.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_SimpleList)
                cacheItemToGet.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_SimpleList)

                Dim cnn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adp As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim usageLogID As Long = DateTime.Now.Ticks

                cacheItemToGet.Parameters = cacheItemToGet.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open throws, and the general Catch below then finalises with that
                    ' exception.
                    If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)

                    cmd = New SqlClient.SqlCommand With {.Connection = cnn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemToGet.QueryTimeout, .CommandText = cacheItemToGet.ProcName}
                    cmd.Parameters.AddRange(cacheItemToGet.SQLParameters.ToArray)
                    adp.SelectCommand = cmd

                    dt.BeginLoadData()
                    adp.Fill(dt)
                    dt.EndLoadData()

                    'check if max rows retrieved
                    Dim rowCount As Integer = dt.Rows.Count()
                    ' With MaxRows 1000 and 1500 rows returned, the entry is flagged IsMaxRows and
                    ' keeps the first 1000 rows. When MaxRows is Nothing, nothing is trimmed.
                    If cacheItemToGet.MaxRows IsNot Nothing AndAlso rowCount > cacheItemToGet.MaxRows Then
                        cacheItemToGet.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(cacheItemToGet.MaxRows.Value).CopyToDataTable
                    End If

                    'save response
                    cacheItemToGet.MasterData = dt
                    ' The entry is added only after a successful fill, so a failed query is never
                    ' cached and the next call tries again.
                    CacheItemList.Add(cacheItemToGet)

                    cacheItemToGet.Finalise(errorLogID, usageLogID, , , , False)

                Catch exSql As SqlClient.SqlException
                    cacheItemToGet.Finalise(errorLogID, usageLogID, , , exSql, False)
                Catch ex As Exception
                    cacheItemToGet.Finalise(errorLogID, usageLogID, , ex, , False)
                Finally
                    ' The connection and adapter are released on both success and failure.
                    If cnn IsNot Nothing Then cnn.CloseConn()
                    cnn.Dispose()
                    adp.Dispose()
                End Try

                ' A failed entry is returned as is, without the max-rows handler or ApplyLinq.
                If Not cacheItemToGet.Success Then Return cacheItemToGet

            End If

            'handle if max rows returned
            If cacheItemToGet.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItemToGet)

            'returned cache item
            Return cacheItemToGet.ApplyLinq(StocktakeStockLocationID, StocktakeID, IsInternal, IsNotCompleteOrCancelled, IsStockCageAssetWithReSort)

        Finally
            ' The hide callback runs here even on a cache hit and on an early return.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

''' <summary>
''' Declares no members.
''' </summary>
Public Class CacheExpiry

End Class

End Namespace

' Returns manufacturer rows for one asset model, calling usp_GetManufacturer_ByAssetModel only
' when this instance's cache has no live match. Get first drops expired items from CacheItemList.
' It then searches the remaining items for one whose AssetModelID matches. On a miss it reads the
' query timeout, expiry and row cap from the data layer, fills a DataTable, trims it to the cap,
' caches the item and finalises it. The APSV hourglass and max-rows callbacks are invoked around
' this work, and the hide callback runs in the outer Finally on every path.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.Manufacturer_ByAssetModel
Public Class API

    ''' <summary>
    ''' These credentials are passed to OpenConn each time a cache miss queries the database.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' The cache belongs to this API instance. BlockingCollection lets the purge loop's TryTake and
    ''' Add run alongside other callers, and no bound is set.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Manufacturer_ByAssetModel"

    ''' <summary>
    ''' Default property, so api(id) can be used. The result is True only when exactly one cached
    ''' item has this CacheItemID, so zero matches or a duplicate both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional AssetModelID As System.Nullable(Of Integer) = Nothing) As CacheItem
        Dim result As CacheItem
        ' The new item carries the requested key. It is replaced only if the search finds a match,
        ' so the MasterData test below separates a cache hit from an item that still needs
        ' loading.
        Dim currentResult As New CacheItem(AssetModelID)
        With currentResult
            .ProcName = "usp_GetManufacturer_ByAssetModel"
            .RootName = "Manufacturer_ByAssetModel"
            .RootDisplayName = "Manufacturer_ByAssetModel"
        End With
        Dim errorMessage As String = Nothing
        ' The activity time is recorded before any cache or database work, including on calls that
        ' are answered from the cache.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            ' The loop takes Count items once each and re-adds only those with a future
            ' ExpiryDateTime. For example, with three items of which one has expired, two remain
            ' afterwards. If TryTake finds nothing, nothing is re-added.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Items are searched newest expiry first, so when several match, the most recently
            ' loaded one wins. Both branches apply the same test, so IsMaxRows does not change
            ' which item is chosen.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                If item.IsMaxRows = True Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) = True Then
                        currentResult = item
                        Exit For
                    End If
                Else
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                        currentResult = item
                        Exit For
                    End If
                End If
            Next
            If currentResult.MasterData Is Nothing Then
                With currentResult
                    ' The tick count becomes the item's ID, and it is the value that CacheExists
                    ' looks up.
                    .CacheItemID = Date.Now.Ticks
                    .QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufacturer_ByAssetModel)
                    .CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufacturer_ByAssetModel)
                    ' MaxRows is nullable. If it is Nothing, the comparison rowCount > MaxRows
                    ' below yields Nothing, which If treats as False, so no trimming happens.
                    .MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufacturer_ByAssetModel)
                End With
                Dim objConn As New Framework.Connection
                Dim sqlda As New SqlDataAdapter
                Dim dt As New DataTable
                ' This start timestamp is handed to every Finalise call below.
                Dim bw As Long = Date.Now.Ticks
                ' SQLParameters builds new parameter objects on each read. That keeps the set
                ' stored here separate from the set added to the command below, since a
                ' SqlParameter can belong to only one parameter collection.
                currentResult.Parameters = currentResult.SQLParameters

                Try

                    ' sets the hourglass
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' open the connection
                    If objConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(objConn.ConnectionError)

                    'Set up the recordset from the store procedure
                    Dim sqlCmd As New SqlCommand
                    With sqlCmd
                        .Connection = objConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = currentResult.QueryTimeout
                        .CommandText = currentResult.ProcName
                    End With
                    sqlCmd.Parameters.AddRange(currentResult.SQLParameters.ToArray)
                    sqlda.SelectCommand = sqlCmd

                    ' BeginLoadData and EndLoadData suspend notifications and index upkeep while
                    ' Fill loads the rows.
                    dt.BeginLoadData()

                    ' fill the DataTable.
                    sqlda.Fill(dt)

                    dt.EndLoadData()

                    Dim rowCount = dt.Rows.Count
                    ' For example, if MaxRows is 500 and the procedure returns 620 rows, IsMaxRows
                    ' is set and only the first 500 rows are kept.
                    If rowCount > currentResult.MaxRows Then
                        currentResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(currentResult.MaxRows.Value).CopyToDataTable
                    End If
                    currentResult.MasterData = dt

                    ' Only a successful fill reaches this Add. A failed load is never cached, so
                    ' the next call with the same key queries the database again.
                    CacheItemList.Add(currentResult)
                    currentResult.Finalise(errorMessage, bw, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A SqlException goes in a different Finalise argument from other exceptions,
                    ' so the two kinds of failure are reported separately.
                    currentResult.Finalise(errorMessage, bw, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    currentResult.Finalise(errorMessage, bw, Nothing, ex, Nothing, False)
                Finally
                    ' The connection is closed and the adapter disposed whether the fill succeeded
                    ' or threw.
                    If objConn IsNot Nothing Then objConn.CloseConn()
                    objConn.Dispose()
                    sqlda.Dispose()
                End Try
                ' Return api result in its raw format

                If currentResult.Success = False Then
                    ' Exit Try returns a failed item without raising the max-rows callback, while
                    ' the outer Finally still hides the hourglass.
                    result = currentResult
                    Exit Try
                End If

            End If

            ' This also runs on a cache hit, so a trimmed cached item raises the callback every
            ' time it is served.
            If currentResult.IsMaxRows = True Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentResult)
            result = currentResult

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
        Return result
    End Function
End Class

End Namespace

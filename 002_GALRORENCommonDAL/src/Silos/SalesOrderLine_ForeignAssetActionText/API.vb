Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ForeignAssetActionText
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ' Constructor
    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' BlockingCollection is thread-safe, so concurrent Get calls can add and remove entries.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrderLine_ForeignAssetActionText"

    ' Loop through the cache and see if the item exists.
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id; two entries with the same id read
            ' as absent.
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count() = 1
        End Get
    End Property

#Region "Public Subs"
    ' Add a CacheItem object to the cache.
    Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional FilterAssetModelID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As CacheItem
        Dim item = New CacheItem(AssetTypeID, FilterAssetModelID, ClientID)
        item.ProcName = "usp_GetSalesOrderLine_ForeignAssetActionText"
        item.RootName = "SalesOrderLine_ForeignAssetActionText"
        item.RootDisplayName = "SalesOrderLine_ForeignAssetActionText"
        Dim errorCode As String = Nothing
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try
            ' Expire any old records.
            For i As Integer = 1 To CacheItemList.Count
                Dim cachedItem As CacheItem = Nothing
                If CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cachedItem)
            Next

            ' Exact Match: Return an item which exactly matches the current request.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item1 As CacheItem) item1.ExpiryDateTime)
                ' Entries are visited latest expiry first, so the newest matching fetch is the one
                ' reused.
                If cachedItem.IsMaxRows Then
                    ' When a "Max Rows" condition exists, then we may ONLY return an exact match.
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterAssetModelID, FilterAssetModelID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                Else
                    ' Even without a row cap, all three filters must match, so no broader cached
                    ' result is reused here.
                    If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterAssetModelID, FilterAssetModelID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                        item = cachedItem
                        Exit For
                    End If
                End If
            Next


            ' MasterData is Nothing only on a miss, because entries join the cache only after
            ' being filled.
            If item.MasterData Is Nothing Then
                ' No exact matches were found within the cache.  Retrieve data from the database and insert it into the cache.
                item.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row cap are read under the same key for this procedure.
                item.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetActionText)
                item.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetActionText)
                item.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetActionText)
                Dim conn = New Framework.Connection()
                Dim dbCommand As SqlCommand
                Dim da = New SqlDataAdapter()
                Dim dt = New DataTable
                Dim querystartDateTime = DateTime.Now.Ticks
                ' Parameters keeps the request values with the cached entry; the command gets a
                ' separately built list.
                item.Parameters = item.SQLParameters
                Try
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' Open connection.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    ' Create command object for stored procedure.
                    dbCommand = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }
                    ' Add parameters to command object.
                    dbCommand.Parameters.AddRange(item.SQLParameters.ToArray())
                    ' Add command to data adapater.
                    da.SelectCommand = dbCommand
                    ' Fill data table with data returned by stored procedure.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    ' Retrieved data is now held within the data table.
                    ' Enforce MaxRows condition.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        ' Keeps the first MaxRows rows in procedure order; e.g. 620 rows with
                        ' MaxRows 500 caches 500 and sets IsMaxRows.
                        dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                    End If

                    ' Add populated data table to cache item object.
                    item.MasterData = dt
                    ' Add latest cache item object to the cache.
                    CacheItemList.Add(item)
                    item.Finalise(errorCode, querystartDateTime)
                Catch ex As SqlException
                    ' A failed fetch never reaches CacheItemList.Add, so nothing is cached and the
                    ' next call queries again.
                    item.Finalise(errorCode, querystartDateTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(errorCode, querystartDateTime, Nothing, ex)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' Failures return here, before the max-rows handler runs.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Cached hits flagged IsMaxRows raise the handler again on every return.
            If item.IsMaxRows Then
                Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)
            End If
            [Get] = item
        Finally
            ' Runs on every path, including cache hits where the hourglass was never shown.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace

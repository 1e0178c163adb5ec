' Serves confirmed foreign-asset sales order line lists from an in-memory cache shared by all
' calls on one API instance, and runs the stored procedure only when no cached result fits. Get
' drops expired entries and then scans the rest by latest expiry. It reuses truncated results only
' for identical filters, and otherwise reuses any result whose filters match or were left open. On
' a miss it fetches, truncates to MaxRows, caches the item and calls Finalise. The chosen item is
' then passed through ApplyLinq with the request's filters.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace Silos.SalesOrderLine_ForeignAssetConfirmedList
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ' Constructor
    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' With the default constructor this is backed by a ConcurrentQueue, so TryTake removes the
    ''' oldest-added item and Add appends, which the expiry pass in Get relies on.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "SalesOrderLine_ForeignAssetConfirmedList"

    ' Loop through the cache and see if the item exists.
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id; ids come from DateTime.Now.Ticks,
            ' and if two items share one the result is False.
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count() = 1
        End Get
    End Property

#Region "Public Shared Subs"
#End Region

#Region "Public Subs"
    ' Add a CacheItem object to the cache.
    Public Function [Get](Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional OriginatorClientID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional ForeignAssetStatusID As Integer? = Nothing) As CacheItem
        ' Starts as a fresh uncached item holding the request filters; it is replaced only by a
        ' cached match, and an empty MasterData below marks the miss.
        Dim item = New CacheItem(AssetSerialNo, AssetTypeID, ConsignmentClientID, LocationID, OriginatorClientID, SalesOrderID, ForeignAssetStatusID)
        item.ProcName = "usp_GetSalesOrderLine_ForeignAssetConfirmedList"
        item.RootName = "SalesOrderLine_ForeignAssetConfirmedList"
        item.RootDisplayName = "SalesOrderLine_ForeignAssetConfirmedList"
        ' errorCode stays Nothing and is passed unchanged to every Finalise call.
        Dim errorCode As String = Nothing
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try
            ' Expire any old records.
            For i As Integer = 1 To CacheItemList.Count
                Dim cachedItem As CacheItem = Nothing
                ' Runs Count times, taking each item once from the front and re-adding it at the
                ' back only while ExpiryDateTime is still in the future, so expired items drop out
                ' and order is kept.
                If CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cachedItem)
            Next

            ' Exact Match: Return an item which exactly matches the current request.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item1 As CacheItem) item1.ExpiryDateTime)
                ' Truncated data cannot be narrowed later. Otherwise a cached filter of Nothing
                ' covers any requested value: cached LocationID Nothing with OriginatorClientID 5
                ' serves LocationID 12 for originator 5, but never originator 6, since
                ' OriginatorClientID is always compared.
                If cachedItem.IsMaxRows Then
                    ' When a "Max Rows" condition exists, then we may ONLY return an exact match (MAX Rows conditions have no associated hierachy, and therefore, an exact match is the only type of match we can do).
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) _
                        OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ForeignAssetStatusID, ForeignAssetStatusID) Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                Else
                    ' Lowest denominator wins.
                    If (cachedItem.AssetSerialNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo)) AndAlso
                        (Not cachedItem.AssetTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID)) AndAlso
                        (Not cachedItem.ConsignmentClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID)) AndAlso
                        (Not cachedItem.LocationID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID)) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.OriginatorClientID, OriginatorClientID) AndAlso
                        (Not cachedItem.SalesOrderID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID)) AndAlso
                        (Not cachedItem.ForeignAssetStatusID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ForeignAssetStatusID, ForeignAssetStatusID)) Then
                        ' A broader cached set is returned as it is here; ApplyLinq later receives
                        ' the request's own filters.
                        item = cachedItem
                        Exit For
                    End If
                End If
            Next


            If item.MasterData Is Nothing Then
                ' No exact matches were found within the cache.  Retrieve data from the database and insert it into the cache.
                item.CacheItemID = DateTime.Now.Ticks
                ' QueryTimeout, CacheExpiryMins and MaxRows are read per procedure from the data
                ' layer settings.
                item.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedList)
                item.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedList)
                item.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetConfirmedList)
                Dim conn = New Framework.Connection()
                Dim dbCommand As SqlCommand
                Dim da = New SqlDataAdapter()
                Dim dt = New DataTable
                Dim querystartDateTime = DateTime.Now.Ticks
                ' SQLParameters builds new objects on each read, so Parameters and the command
                ' hold separate instances; a SqlParameter can belong to only one parameter
                ' collection.
                item.Parameters = item.SQLParameters
                Try
                    ' Shown only on a database fetch, but hidden in the outer Finally on every
                    ' path, including cache hits.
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
                        ' Example: MaxRows 500 with 620 rows keeps the first 500 and flags the
                        ' item, limiting its reuse to exact matches. With MaxRows 0 and any rows,
                        ' CopyToDataTable gets no rows and throws, ending in the general Catch.
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                    End If

                    ' Add populated data table to cache item object.
                    item.MasterData = dt
                    ' Add latest cache item object to the cache.
                    CacheItemList.Add(item)
                    ' The item is already in the cache before Finalise records the outcome against
                    ' the query start ticks.
                    item.Finalise(errorCode, querystartDateTime)
                Catch ex As SqlException
                    ' Database errors and other exceptions go to different Finalise arguments; a
                    ' failure before the Add leaves the item out of the cache.
                    item.Finalise(errorCode, querystartDateTime, Nothing, Nothing, ex)
                Catch ex As Exception
                    item.Finalise(errorCode, querystartDateTime, Nothing, ex)
                Finally
                    ' Runs on success and failure alike, closing and disposing the connection and
                    ' the adapter.
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' On failure the item is returned at once, skipping max-rows handling and
                ' ApplyLinq; the outer Finally still hides the hourglass.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Raised for fresh and cached truncated results alike.
            If item.IsMaxRows Then
                Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)
            End If
            ' Apply LINQ to the SQL returned data.
            [Get] = item.ApplyLinq(AssetSerialNo, AssetTypeID, ConsignmentClientID, LocationID, SalesOrderID, ForeignAssetStatusID)
        Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace

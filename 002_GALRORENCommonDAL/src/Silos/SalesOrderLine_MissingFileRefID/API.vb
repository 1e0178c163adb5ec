Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_MissingFileRefID
''' <summary>
''' Runs one stored procedure and keeps its results in CacheItemList for as long as this instance
''' lives.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_MissingFileRefID"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item has this id. Zero matches or a duplicate id both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every filter is optional, and Nothing leaves that filter open. A request may be answered
    ''' from a cached item fetched with broader filters.
    ''' </summary>
    Public Function [Get](Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetStatusID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ManufacturerID As Integer? = Nothing, Optional OwnerClientID As Integer? = Nothing, Optional CheckedInDateFrom As Date? = Nothing, Optional CheckedInDateTo As Date? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional StockLayerStockLocationName As String = Nothing, Optional LocationID As Integer? = Nothing) As CacheItem
        ' If no cached item matches, this new item stays the result and is filled from the
        ' database below.
        Dim resultCacheItem As New CacheItem(AssetModelID, AssetSerialNo, AssetStatusID, AssetTypeID, ConsignmentClientID, ManufacturerID, OwnerClientID, CheckedInDateFrom, CheckedInDateTo, StockCageStockLocationName, StockLayerStockLocationName, LocationID) With {.ProcName = "usp_GetSalesOrderLine_MissingFileRefID", .RootName = "SalesOrderLine_MissingFileRefID", .RootDisplayName = "SalesOrderLine_MissingFileRefID"}
        Dim validationMessage As String = Nothing

        ' this causes it to check the lastactivitydatetime
        APSV.LastActivityDateTime = Date.Now
        Try

            ' lets clear out any expired items from cache
            Dim expiredItem As CacheItem
            For i As Integer = 1 To CacheItemList.Count
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            ' sweet, now that i've cleared out all expired items, lets find the first matching item in the list
            Dim SelectedCacheItem As CacheItem
            ' The item that expires latest is tried first, so it wins when several items match.
            For Each SelectedCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' if the selected cache item is a IsMaxRows situation then er.....well lets just see if it matches exactly. but if it does then we can finish the process here
                If SelectedCacheItem.IsMaxRows Then
                    ' A truncated item holds only part of its rows, so it can serve only an
                    ' identical request. Any difference skips it, including the broader-filter
                    ' check below.
                    If Not (ExactMatch(SelectedCacheItem.AssetModelID, AssetModelID) AndAlso ExactMatch(SelectedCacheItem.AssetSerialNo, AssetSerialNo) AndAlso ExactMatch(SelectedCacheItem.AssetStatusID, AssetStatusID) AndAlso ExactMatch(SelectedCacheItem.AssetTypeID, AssetTypeID) AndAlso ExactMatch(SelectedCacheItem.ConsignmentClientID, ConsignmentClientID) AndAlso ExactMatch(SelectedCacheItem.ManufacturerID, ManufacturerID) AndAlso ExactMatch(SelectedCacheItem.OwnerClientID, OwnerClientID) AndAlso ExactMatch(SelectedCacheItem.CheckedInDateFrom, CheckedInDateFrom) AndAlso ExactMatch(SelectedCacheItem.CheckedInDateTo, CheckedInDateTo) AndAlso ExactMatch(SelectedCacheItem.StockCageStockLocationName, StockCageStockLocationName) AndAlso ExactMatch(SelectedCacheItem.StockLayerStockLocationName, StockLayerStockLocationName) AndAlso ExactMatch(SelectedCacheItem.LocationID, LocationID)) Then
                        Continue For
                    Else
                        ' yep, match. thus so sure. thus done. return
                        resultCacheItem = SelectedCacheItem
                        Exit For
                    End If
                End If

                ' if we filter and nothing gets wiped out, then we win
                If (SelectedCacheItem.AssetModelID Is Nothing OrElse ExactMatch(SelectedCacheItem.AssetModelID, AssetModelID)) AndAlso
                   (SelectedCacheItem.AssetSerialNo Is Nothing OrElse ExactMatch(SelectedCacheItem.AssetSerialNo, AssetSerialNo)) AndAlso
                   (SelectedCacheItem.AssetStatusID Is Nothing OrElse ExactMatch(SelectedCacheItem.AssetStatusID, AssetStatusID)) AndAlso
                   (SelectedCacheItem.AssetTypeID Is Nothing OrElse ExactMatch(SelectedCacheItem.AssetTypeID, AssetTypeID)) AndAlso
                   (SelectedCacheItem.ConsignmentClientID Is Nothing OrElse ExactMatch(SelectedCacheItem.ConsignmentClientID, ConsignmentClientID)) AndAlso
                   (SelectedCacheItem.ManufacturerID Is Nothing OrElse ExactMatch(SelectedCacheItem.ManufacturerID, ManufacturerID)) AndAlso
                   (SelectedCacheItem.OwnerClientID Is Nothing OrElse ExactMatch(SelectedCacheItem.OwnerClientID, OwnerClientID)) AndAlso
                   ExactMatch(SelectedCacheItem.CheckedInDateFrom, CheckedInDateFrom) AndAlso
                   ExactMatch(SelectedCacheItem.CheckedInDateTo, CheckedInDateTo) AndAlso
                   SelectedCacheItem.StockCageStockLocationName = StockCageStockLocationName AndAlso
                   (SelectedCacheItem.StockLayerStockLocationName Is Nothing OrElse ExactMatch(SelectedCacheItem.StockLayerStockLocationName, StockLayerStockLocationName)) AndAlso
                   ExactMatch(SelectedCacheItem.LocationID, LocationID) Then

                    ' sweet, parameter for warehouse is basically a given for every item in cache.

                    ' we have a winner
                    resultCacheItem = SelectedCacheItem
                    ' A Nothing filter on a cached item means it holds rows for every value, and
                    ' ApplyLinq narrows them later. Dates, cage name and LocationID must match
                    ' exactly because ApplyLinq does not filter on them. Cage name uses =, under
                    ' which Nothing and "" compare equal.
                    Exit For
                End If
            Next

            ' so we need to go to the database, do we have a match in ram?
            If resultCacheItem.MasterData Is Nothing Then

                resultCacheItem.CacheItemID = Date.Now.Ticks

                ' setup query timeout
                resultCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MissingFileRefID)

                ' setup cache expiry
                resultCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MissingFileRefID)

                ' setup max rows
                resultCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MissingFileRefID)

                ' housekeeping to make the logging easier
                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' This is a separate Ticks read from CacheItemID, so the two values can differ.
                Dim NewCacheItemID = Date.Now.Ticks

                resultCacheItem.Parameters = resultCacheItem.SQLParameters

                Try

                    ' show the user a hour glass
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open goes to the general Exception handler, so it ends in Finalise
                    ' and is not thrown to the caller.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    Cmd = New SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultCacheItem.QueryTimeout,
                        .CommandText = resultCacheItem.ProcName
                    }

                    Cmd.Parameters.AddRange(resultCacheItem.SQLParameters.ToArray())
                    da.SelectCommand = Cmd

                    ' this line speeds up autosizecolumn massively
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' if user wants an IsMaxRows situation
                    If dt.Rows.Count > resultCacheItem.MaxRows Then
                        ' With MaxRows 500, 501 returned rows set IsMaxRows and keep 500, while
                        ' exactly 500 rows are not flagged. If MaxRows is Nothing, the comparison
                        ' yields Nothing and no truncation happens.
                        resultCacheItem.IsMaxRows = True

                        ' If MaxRows is 0 and any rows come back, Take yields nothing and
                        ' CopyToDataTable throws, which lands in the general handler.
                        dt = dt.AsEnumerable().Take(resultCacheItem.MaxRows.Value).CopyToDataTable()
                    End If

                    ' setup master data
                    resultCacheItem.MasterData = dt
                    ' Only a completed fill reaches this line, so a failed query is never cached.
                    CacheItemList.Add(resultCacheItem)

                    ' finalise
                    resultCacheItem.Finalise(validationMessage, NewCacheItemID, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors go into different argument slots of Finalise.
                    resultCacheItem.Finalise(validationMessage, NewCacheItemID, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    resultCacheItem.Finalise(validationMessage, NewCacheItemID, Nothing, ex, Nothing, False)
                Finally
                    If Conn IsNot Nothing Then
                        Conn.CloseConn()
                    End If
                    Conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed fetch is returned as is, without ApplyLinq and without the max-rows
                ' handler.
                If Not resultCacheItem.Success Then Return resultCacheItem
            End If

            ' if we are here, then it means we havent got a minacheitem (and we didnt a minute ago, so that means Cacheitem.MasterData exists. 

            ' so now lets filter as per BAU
            If resultCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultCacheItem)

            ' Only the filters a cached item may leave open are applied here, so the returned rows
            ' match this request.
            Return resultCacheItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetStatusID, AssetTypeID, ConsignmentClientID, ManufacturerID, OwnerClientID, StockLayerStockLocationName)

        Finally
            ' This runs on every path, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class
End Namespace

' Returns the simple stock layer list from a per-instance cache and calls
' usp_GetStockLocation_StockLayerSimpleList only when no unexpired item matches the IsActive and
' StockCageStockLocationID arguments. Get prunes expired entries and scans the survivors by latest
' expiry. On a miss it loads rows with settings from APSV.DataLayer, caps them at MaxRows, caches
' the item and calls Finalise. A successful call returns ApplyLinq's result for IsActive; a failed
' load returns the new, uncached item.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_StockLayerSimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockLayerSimpleList"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Counts the items carrying this ID and answers True only for exactly one, so
            ' duplicated tick IDs read as absent.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional IsActive As Boolean = False, Optional StockCageStockLocationID As Nullable(Of Integer) = Nothing) As CacheItem
        Dim requestedItem As New CacheItem(IsActive, StockCageStockLocationID)
        requestedItem.ProcName = "usp_GetStockLocation_StockLayerSimpleList"
        requestedItem.RootName = "StockLocation_StockLayerSimpleList"
        requestedItem.RootDisplayName = "StockLocation_StockLayerSimpleList"
        Dim HashKey As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' The loop runs once per item present at the start; each taken item is re-added only
            ' if its ExpiryDateTime lies ahead of now.
            For i As Integer = 1 To CacheItemList.Count
                Dim c As CacheItem = Nothing
                If CacheItemList.TryTake(c) AndAlso c.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(c)
            Next

            ' With descending expiry order, the first compatible item found is the one that
            ' expires last.
            For Each c In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' Items flagged IsMaxRows match only when both IsActive and the location ID equal
                ' the request exactly.
                If c.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(c.IsActive, IsActive) OrElse Not GeneralHelpers.ExactMatch(c.StockCageStockLocationID, StockCageStockLocationID) Then Continue For
                    requestedItem = c
                    Exit For
                Else
                    ' Other items are skipped only when cached with IsActive True and the request
                    ' is False; one cached with False serves either request, but the location ID
                    ' must still match exactly.
                    If c.IsActive AndAlso c.IsActive <> IsActive Then Continue For
                    If Not GeneralHelpers.ExactMatch(c.StockCageStockLocationID, StockCageStockLocationID) Then Continue For
                    requestedItem = c
                    Exit For
                End If
            Next

            If requestedItem.MasterData Is Nothing Then
                ' Reaching here means the scan found nothing; the current ticks become the new
                ' CacheItemID, which CacheExists looks up.
                requestedItem.CacheItemID = DateTime.Now.Ticks
                requestedItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockLayerSimpleList)
                requestedItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockLayerSimpleList)
                requestedItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockLayerSimpleList)
                Dim connection As New Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim masterData As DataTable = New DataTable
                Dim queryStartTime As Long = DateTime.Now.Ticks
                requestedItem.Parameters = requestedItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' The Throw lands in the general Catch of this same Try, so a connection
                    ' failure is reported through Finalise and does not escape Get.
                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(connection.ConnectionError)
                    Else
                        command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = requestedItem.QueryTimeout,
                            .CommandText = requestedItem.ProcName
                        }

                        command.Parameters.AddRange(requestedItem.SQLParameters.ToArray)
                        adapter.SelectCommand = command
                        masterData.BeginLoadData()
                        adapter.Fill(masterData)
                        masterData.EndLoadData()

                        Dim RowCount As Integer = masterData.Rows.Count
                        ' Example: MaxRows 200 with 350 returned rows keeps the first 200 and sets
                        ' IsMaxRows; exactly 200 rows are kept whole without the flag.
                        If (RowCount > requestedItem.MaxRows) Then
                            requestedItem.IsMaxRows = True
                            masterData = masterData.AsEnumerable.Take(requestedItem.MaxRows).CopyToDataTable
                        End If
                        requestedItem.MasterData = masterData

                        ' Cached only here, after a successful fill, so an exception earlier in
                        ' the Try never leaves an item in CacheItemList.
                        CacheItemList.Add(requestedItem)

                        requestedItem.Finalise(HashKey, queryStartTime, Nothing, Nothing, Nothing, False)
                        Exit Try
                    End If
                Catch ex As SqlException
                    requestedItem.Finalise(HashKey, queryStartTime, Nothing, Nothing, ex, False)
                    Exit Try
                Catch ex As Exception
                    requestedItem.Finalise(HashKey, queryStartTime, Nothing, ex, Nothing, False)
                    Exit Try
                Finally
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                    adapter.Dispose()
                End Try
                'MAINTAIN the order below - Success then (MasterData Is Nothing)
                If Not requestedItem.Success Then Return requestedItem
            End If
            ' Fires for cached truncated items too, not just for fresh loads.
            If requestedItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(requestedItem)
            Return requestedItem.ApplyLinq(IsActive)
        Finally
            ' Hidden on every exit path, even when the cache answered and the hourglass was never
            ' shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace

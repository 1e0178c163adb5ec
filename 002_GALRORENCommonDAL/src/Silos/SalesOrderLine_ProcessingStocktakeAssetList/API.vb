' Serves stocktake asset-list rows from an in-memory cache and calls the stored procedure only
' when no cached entry can answer the request. Get first drops expired entries and then looks for
' a reusable entry. On a miss it fetches, trims and caches a new entry, and finally passes the
' entry to ApplyLinq so the caller receives a narrowed copy. CacheItemList is shared by every call
' on one instance; BlockingCollection makes each single add and take thread-safe. APSV callbacks
' let the UI show an hourglass and react to truncated results.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ProcessingStocktakeAssetList
Public Class API

    ''' <summary>
    ''' Fixed at construction and used to open a new connection on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ProcessingStocktakeAssetList"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so a count of zero or two gives False.
    ''' IDs are the tick counts taken at fetch time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ' get the master data
    Public Function [Get](Optional DateFrom As DateTime? = Nothing,
                          Optional DateTo As DateTime? = Nothing,
                          Optional AssetModelID As Integer? = Nothing,
                          Optional AssetTypeID As Integer? = Nothing,
                          Optional ConsignmentClientID As Integer? = Nothing,
                          Optional ServiceContractID As Integer? = Nothing,
                          Optional ServiceTypeID As Integer? = Nothing) As CacheItem

        ' Starts as an empty request carrying the caller's filters. A matching cached entry
        ' replaces it; otherwise this item is filled and cached.
        Dim currentItem As New CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)
        currentItem.ProcName = "usp_GetSalesOrderLine_ProcessingStocktakeAssetList"
        currentItem.RootName = "SalesOrderLine_ProcessingStocktakeAssetList"
        currentItem.RootDisplayName = "SalesOrderLine_ProcessingStocktakeAssetList"

        Dim errMsg As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now ' reset the timer

        ' The outer Try makes HideDALHourGlass run on every exit, including the early error return
        ' and any exception from ApplyLinq.
        Try

            ' remove expired items
            For i As Integer = 1 To CacheItemList.Count
                ' Runs as many times as the count at the start. The default backing store is a
                ' FIFO queue, so each pass takes the oldest entry and re-adds it at the back only
                ' if it is unexpired, and each starting entry is seen once.
                Dim ci As CacheItem = Nothing
                If CacheItemList.TryTake(ci) AndAlso ci.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(ci)
            Next

            ' find the first exact match which can satisfy this request
            For Each ci In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' evaluate each item and use the for loop to find which item works

                If ci.IsMaxRows Then
                    ' see if the complete property signature of query matches exactly, else next row
                    If GeneralHelpers.ExactMatch(ci.DateFrom, DateFrom) AndAlso
                       GeneralHelpers.ExactMatch(ci.DateTo, DateTo) AndAlso
                       GeneralHelpers.ExactMatch(ci.AssetModelID, AssetModelID) AndAlso
                       GeneralHelpers.ExactMatch(ci.AssetTypeID, AssetTypeID) AndAlso
                       GeneralHelpers.ExactMatch(ci.ConsignmentClientID, ConsignmentClientID) AndAlso
                       GeneralHelpers.ExactMatch(ci.ServiceContractID, ServiceContractID) AndAlso
                       GeneralHelpers.ExactMatch(ci.ServiceTypeID, ServiceTypeID) Then
                        ' A truncated entry lacks rows and cannot be narrowed, so it is reused
                        ' only when all seven filters equal the request.
                        currentItem = ci
                        Exit For
                    End If
                Else
                    ' see if the semi-complete property signature of query matches exactly, else next row

                    If GeneralHelpers.ExactMatch(ci.DateFrom, DateFrom) AndAlso
                       GeneralHelpers.ExactMatch(ci.DateTo, DateTo) AndAlso
                       (ci.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(ci.AssetModelID, AssetModelID)) AndAlso
                       (ci.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(ci.AssetTypeID, AssetTypeID)) AndAlso
                       GeneralHelpers.ExactMatch(ci.ConsignmentClientID, ConsignmentClientID) AndAlso
                       (ci.ServiceContractID Is Nothing OrElse GeneralHelpers.ExactMatch(ci.ServiceContractID, ServiceContractID)) AndAlso
                       (ci.ServiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(ci.ServiceTypeID, ServiceTypeID)) Then
                        ' found the first matching item. That is the best one available
                        currentItem = ci
                        ' Dates and ConsignmentClientID must match exactly, while the other four
                        ' filters also accept an entry fetched without them. For example, an entry
                        ' with AssetModelID Nothing serves a request for 7, but one fetched for 7
                        ' never serves Nothing. Entries are scanned longest-lived first, so the
                        ' first hit is kept.
                        Exit For
                    End If
                End If

                ' that query did not have a match, so try the next query (i.e. make the for loop continue)
            Next

            ' get the data if a cache item was not found
            If currentItem.MasterData Is Nothing Then

                ' Tick count at fetch time becomes the ID that CacheExists looks up.
                currentItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, cache lifetime and row limit are read per procedure from the data
                ' layer's settings.
                currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingStocktakeAssetList)
                currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingStocktakeAssetList)
                currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingStocktakeAssetList)

                ' for SQL timing
                Dim dbConnection = New Connection
                Dim command As SqlCommand
                Dim da As New SqlDataAdapter
                Dim masterData As New DataTable
                ' Start time in ticks, handed to Finalise for timing.
                Dim dbStartTime = DateTime.Now.Ticks

                ' Keeps its own parameter list for Finalise and callers; the command gets a
                ' separately built list.
                currentItem.Parameters = currentItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' Throwing routes a failed connection through the general catch, so Finalise
                    ' records it like any other error.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    command = New SqlCommand() With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = currentItem.QueryTimeout,
                        .CommandText = currentItem.ProcName}

                    command.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                    da.SelectCommand = command

                    ' load the dataset with the results of executing the stored procedure in SQL Server
                    masterData.BeginLoadData() ' Turns off notifications, index maintenance, and constraints while loading data
                    da.Fill(masterData)
                    masterData.EndLoadData() ' reset

                    ' MAX ROWS
                    If masterData.Rows.Count > currentItem.MaxRows Then
                        currentItem.IsMaxRows = True
                        masterData = masterData.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
                    End If

                    currentItem.MasterData = masterData
                    ' Add runs only after Fill and any trimming succeed, so failed fetches are
                    ' never cached.
                    CacheItemList.Add(currentItem) ' cache the item

                    ' log DB speed
                    currentItem.Finalise(errMsg, dbStartTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' Errors are recorded through Finalise instead of being thrown, and the caller
                    ' then checks Success.
                    currentItem.Finalise(errMsg, dbStartTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    currentItem.Finalise(errMsg, dbStartTime, Nothing, ex, Nothing, False)

                Finally
                    ' Closes and disposes the connection and adapter on success and on failure.
                    If dbConnection IsNot Nothing Then
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                    da.Dispose()
                End Try
                ' ===================================

                If Not currentItem.Success Then ' sql or other error
                    ' A failed item is returned unfiltered, without ApplyLinq.
                    Return currentItem
                End If
            End If

            ' Also fires when a truncated cached entry is reused, not only after a fresh fetch.
            If currentItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(currentItem)
            End If

            ' Only the four filters that a complete entry may lack are passed on, because dates
            ' and consignment client already match exactly.
            Return currentItem.ApplyLinq(AssetModelID, AssetTypeID, ServiceContractID, ServiceTypeID)

        Finally
            ' Runs on cache hits too, even though the hourglass is shown only on a miss.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

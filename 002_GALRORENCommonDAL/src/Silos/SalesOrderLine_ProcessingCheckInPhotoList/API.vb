' Serves the stored procedure's results for one set of filter values, keeping earlier results in
' an in-memory cache so that similar requests can be answered without going back to the database.
' Get first drops expired cache items, then looks for a cached item whose filters cover the
' request. If none is found, it runs the procedure, trims the rows to the configured maximum and
' caches the whole result. In every case the caller gets a new item narrowed by ApplyLinq to the
' requested ID filters, and the cached copy stays as it was.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers

Namespace Silos.SalesOrderLine_ProcessingCheckInPhotoList
Public Class API
    ''' <summary>
    ''' Read on every cache miss to open a fresh connection; this class keeps no connection open
    ''' between calls.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Properties"
    ''' <summary>
    ''' Shared by all Get calls on this instance and holds unfiltered results, one item per distinct
    ''' query run against the database.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ProcessingCheckInPhotoList"
    ''' <summary>
    ''' Default indexer, so callers can write api(id); it is True only when exactly one cached item
    ''' has that CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    Public Function [Get](
        Optional DateFrom As Date? = Nothing,
        Optional DateTo As Date? = Nothing,
        Optional AssetModelID As Integer? = Nothing,
        Optional AssetTypeID As Integer? = Nothing,
        Optional ConsignmentClientID As Integer? = Nothing,
        Optional ServiceContractID As Integer? = Nothing,
        Optional ServiceTypeID As Integer? = Nothing
        ) As CacheItem

        ' Holds the requested filters; if no cached item is picked below, this same object is
        ' filled from the database and cached.
        [Get] = New CacheItem(
            DateFrom,
            DateTo,
            AssetModelID,
            AssetTypeID,
            ConsignmentClientID,
            ServiceContractID,
            ServiceTypeID
            )

        With [Get]
            .ProcName = "usp_GetSalesOrderLine_ProcessingCheckInPhotoList"
            .RootName = "SalesOrderLine_ProcessingCheckInPhotoList"
            .RootDisplayName = "SalesOrderLine_ProcessingCheckInPhotoList"
        End With

        Dim ErrMessage As String = Nothing

        ' Recorded on every call, whether or not the database is queried.
        APSV.LastActivityDateTime = DateTime.Now

        ' The Finally hides the hourglass on every exit, including the early Exit Function after a
        ' failed query.
        Try

            'remove expired caches
            For i As Integer = 1 To CacheItemList.Count
                ' The loop count is fixed when the loop starts, so each item is taken once: kept
                ' items are added back at the tail and expired ones are dropped.
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            'orderby descending so that any records with MaxRows get picked up first
            'otherwise possibility that a filtered version that is complete, but lacking MaxRows, could get picked up first
            For Each cache In (
                From item In CacheItemList
                Order By item.ExpiryDateTime Descending
                )
                ' A truncated cache item lacks rows beyond the cap, so narrowing it could silently
                ' drop matches; it is reused only when every filter is identical.
                If cache.IsMaxRows Then
                    'get cache with same filter parameters, but having MaxRows
                    If ExactMatch(cache.DateFrom, DateFrom) AndAlso
                       ExactMatch(cache.DateTo, DateTo) AndAlso
                       ExactMatch(cache.AssetModelID, AssetModelID) AndAlso
                       ExactMatch(cache.AssetTypeID, AssetTypeID) AndAlso
                       ExactMatch(cache.ConsignmentClientID, ConsignmentClientID) AndAlso
                       ExactMatch(cache.ServiceContractID, ServiceContractID) AndAlso
                       ExactMatch(cache.ServiceTypeID, ServiceTypeID) Then
                        'full match with MaxRows
                        [Get] = cache
                        Exit For
                    Else
                        'not exact match WRT filter parameters, so skip to next
                        Continue For
                    End If
                ElseIf ExactMatch(cache.DateFrom, DateFrom) AndAlso
                       ExactMatch(cache.DateTo, DateTo) AndAlso
                       (cache.AssetModelID Is Nothing OrElse ExactMatch(cache.AssetModelID, AssetModelID)) AndAlso
                       (cache.AssetTypeID Is Nothing OrElse ExactMatch(cache.AssetTypeID, AssetTypeID)) AndAlso
                       ExactMatch(cache.ConsignmentClientID, ConsignmentClientID) AndAlso
                       (cache.ServiceContractID Is Nothing OrElse ExactMatch(cache.ServiceContractID, ServiceContractID)) AndAlso
                       (cache.ServiceTypeID Is Nothing OrElse ExactMatch(cache.ServiceTypeID, ServiceTypeID)) Then
                    'full match
                    [Get] = cache
                    ' A complete item is reused when dates and ConsignmentClientID are identical
                    ' and each ID filter is either unset in the cache or equal, e.g. a cache with
                    ' AssetTypeID Nothing answers a request for AssetTypeID 5.
                    Exit For
                End If
            Next

            ' Items enter CacheItemList only after MasterData is set, so a selected cache item
            ' skips the query and only the new item is filled here.
            If [Get].MasterData Is Nothing Then

                ' Ticks give a practically unique ID, which the CacheExists indexer looks up.
                [Get].CacheItemID = Date.Now.Ticks
                [Get].QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckInPhotoList)
                [Get].CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckInPhotoList)
                [Get].MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingCheckInPhotoList)

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim DalID As Long = Date.Now.Ticks
                [Get].Parameters = [Get].SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' Throwing sends the connection error through the general Catch, so it is
                    ' reported via Finalise like any other failure.
                    If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = [Get].QueryTimeout,
                        .CommandText = [Get].ProcName
                    }

                    cmd.Parameters.AddRange([Get].SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' rows, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' E.g. MaxRows 500 and 620 returned rows: IsMaxRows becomes True and only the
                    ' first 500 rows are kept and cached.
                    If dt.Rows.Count > [Get].MaxRows Then
                        [Get].IsMaxRows = True
                        dt = dt.AsEnumerable.Take([Get].MaxRows.Value).CopyToDataTable
                    End If

                    [Get].MasterData = dt

                    'add to cache collection
                    CacheItemList.Add([Get])

                    [Get].Finalise(ErrMessage, DalID, Nothing, Nothing, Nothing, False)

                Catch SQLex As SqlException
                    [Get].Finalise(ErrMessage, DalID, Nothing, Nothing, SQLex, False)
                Catch ex As Exception
                    [Get].Finalise(ErrMessage, DalID, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' On failure, the item is returned unfiltered and is not cached, since the Add
                ' only runs after a successful fill.
                If [Get].Success = False Then
                    Exit Function
                End If

            End If

            ' Raised for cached and fresh truncated results alike, so the handler runs on every
            ' such request.
            If [Get].IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke([Get])

            'LINQ - filter results, so similar filtered results don't have to come from the database
            'e.g. don't get AppSettings.PermissionLevels for a certain user, without regard to UserName, 
            ' then cache the filter-narrowed results again by UserName
            Return [Get].ApplyLinq(AssetModelID, AssetTypeID, ServiceContractID, ServiceTypeID)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace

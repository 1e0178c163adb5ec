Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceGroupType
''' <summary>
''' Serves usp_GetClientInvoiceGroupType results from an in-memory cache keyed by group type ID and
''' IsUserOption; there is no per-user filter here.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceGroupType"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    '******************************************************************************
    'With the exception of CacheExists, all parameters should have default values 
    '******************************************************************************
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has the id; no entry, or duplicates, give False.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    ''' <summary>
    ''' IsUserOption is a plain Boolean, so its Nothing default is False, and every request and
    ''' cached entry carries a value, never an unset one.
    ''' </summary>
    Public Function [Get](Optional ClientInvoiceGroupTypeID? As Integer = Nothing, Optional IsUserOption As Boolean = Nothing) As CacheItem

        '*************************************************
        'Create a new CacheItem instance for the caller
        '*************************************************
        Dim requestedCacheItem As New CacheItem(ClientInvoiceGroupTypeID, IsUserOption)
        With requestedCacheItem
            .ProcName = "usp_GetClientInvoiceGroupType"

            .RootName = "ClientInvoiceGroupType" 'Only applicable where we want to get ALL objects but we don't so we'll set it to something meaningless
            .RootDisplayName = "ClientInvoiceGroupType"
        End With

        ' No WebUID exists in this silo, so customerID stays Nothing in every Finalise call.
        Dim customerID As String = Nothing

        '**************************************************************
        'At this point the requestedCacheItem instance has the following
        'properties populated:
        '   [ProcName, ClientInvoiceGroupTypeID,IsUserOption]
        'Other properties have their default values until overriden
        'by cache item properties
        '**************************************************************
        APSV.LastActivityDateTime = DateTime.Now
        ' The Finally hides the hourglass on every exit, including cache hits where it was never
        ' shown.
        Try

            '**********************************************************************************************
            'Expired caches are only removed when [Get] is invoked
            '**********************************************************************************************
            Dim expiryCheckTime As DateTime = DateTime.Now
            For pass As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > expiryCheckTime Then
                    CacheItemList.Add(takenItem)
                End If
            Next

            ' Newest expiry first, so when several entries qualify the most recently loaded one is
            ' served.
            For Each cacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cacheItem.IsMaxRows Then
                    '******************************************************************************************************************************************
                    'When a cacheItem IsMaxRows, each get request is for a specific row which may or may not already be in the cache
                    '******************************************************************************************************************************************
                    If (Not cacheItem.ClientInvoiceGroupTypeID.ExactMatch(ClientInvoiceGroupTypeID)) OrElse
                       (Not cacheItem.IsUserOption.ExactMatch(IsUserOption)) Then
                        Continue For
                    Else
                        requestedCacheItem = cacheItem
                        Exit For
                    End If
                Else
                    '******************************************************************************************************************************************
                    'Where IsMaxRows is false then if we find a match here we know that it is already in the cache so we exit
                    '******************************************************************************************************************************************
                    If cacheItem.ClientInvoiceGroupTypeID Is Nothing OrElse cacheItem.ClientInvoiceGroupTypeID.ExactMatch(ClientInvoiceGroupTypeID) Then
                        ' Untrimmed entries match loosely: one loaded with no ID serves any ID,
                        ' and one with IsUserOption False serves True requests too, so cached
                        ' (Nothing, False) answers a request for (12, True).
                        If cacheItem.IsUserOption = False OrElse cacheItem.IsUserOption = IsUserOption Then
                            requestedCacheItem = cacheItem
                            Exit For
                        End If
                    End If

                End If
            Next

            ' Nothing here means no cached entry matched, since entries are added only after their
            ' table is assigned.
            If requestedCacheItem.MasterData Is Nothing Then
                '***********************************************************************************************************
                'Since we don't find a match and passed the contextual check if applicable, then we need to go to the database
                '***********************************************************************************************************
                requestedCacheItem.CacheItemID = DateTime.Now.Ticks
                ' All three settings share key 21683, so that entry sets timeout, expiry and row
                ' cap together.
                requestedCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceGroupType)
                requestedCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceGroupType)
                requestedCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceGroupType)

                Dim appDB As New Connection
                Dim cmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                '*******************************************************************************
                'requestStartTick indicates SQL processing start. The difference in ticks 
                'between requestStartTick and SQL end will result in the time taken to execute
                '*******************************************************************************
                Dim requestStartTick As Long = DateTime.Now.Ticks
                ' The command below gets a second list from another read, so no SqlParameter is in
                ' two collections.
                requestedCacheItem.Parameters = requestedCacheItem.SQLParameters

                Try
                    '***********************
                    'Call happens directly
                    '***********************

                    APSV.ShowDALHourGlass?.Invoke()

                    '***********************
                    'Call happens directly
                    '***********************
                    If Not appDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(appDB.ConnectionError)

                    cmd = New SqlCommand With {
                        .Connection = appDB.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = requestedCacheItem.QueryTimeout,
                        .CommandText = requestedCacheItem.ProcName
                    }

                    cmd.Parameters.AddRange(requestedCacheItem.SQLParameters.ToArray)

                    dataAdapter.SelectCommand = cmd
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    Dim rowCount As Integer = dataTable.Rows.Count
                    ' With MaxRows 200 and 350 rows returned, the first 200 are kept and IsMaxRows
                    ' is set.
                    If rowCount > requestedCacheItem.MaxRows Then
                        requestedCacheItem.IsMaxRows = True

                        '**********************************************************************************
                        'Take the first nn rows up to the MaxRows value. Linq.Take value type is Integer
                        '**********************************************************************************
                        dataTable = dataTable.AsEnumerable.Take(requestedCacheItem.MaxRows).CopyToDataTable
                    End If

                    requestedCacheItem.MasterData = dataTable

                    ' Reached only after a successful fill, so a failed load is never cached and
                    ' the next call retries the database.
                    CacheItemList.Add(requestedCacheItem)

                    requestedCacheItem.Finalise(customerID, requestStartTick, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    ' The SqlException handler comes first; otherwise the general handler after it
                    ' would take the exception.
                    requestedCacheItem.Finalise(customerID, requestStartTick, Nothing, Nothing, sqlException, False)
                Catch exception As Exception
                    requestedCacheItem.Finalise(customerID, requestStartTick, Nothing, exception, Nothing, False)
                Finally
                    If appDB IsNot Nothing Then
                        appDB.CloseConn()  'let us sql pool this connection
                    End If
                    appDB.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' A failed load returns the item itself, skipping the max-rows handler and
                ' ApplyLinq.
                If Not requestedCacheItem.Success Then
                    '*********************************************************
                    'Got the data but some contextual problem prevents return
                    '*********************************************************
                    Return requestedCacheItem
                End If
            End If

            If requestedCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(requestedCacheItem)
            End If

            ' The requested keys are passed, not the entry's, because the matched entry may have
            ' been loaded with broader keys.
            Return requestedCacheItem.ApplyLinq(ClientInvoiceGroupTypeID, IsUserOption)

        Finally
            '**********************************************************************************
            'This is a finally block and will execute irrespective of try catch branches taken 
            '**********************************************************************************
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class
End Namespace

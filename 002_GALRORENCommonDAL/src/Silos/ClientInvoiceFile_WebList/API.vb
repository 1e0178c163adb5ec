Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceFile_WebList
''' <summary>
''' Serves usp_GetClientInvoiceFile_WebList results from an in-memory cache keyed by
''' ClientInvoiceID, and hands each caller a copy filtered to the clients its WebUID may see.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceFile_WebList"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    '******************************************************************************
    'With the exception of CacheExists, all parameters should have default values 
    '******************************************************************************
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the id; no entry, or two entries created in
            ' the same tick, both give False.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    ''' <summary>
    ''' Both keys are optional. ClientInvoiceID is the cache key and the stored procedure filter,
    ''' while WebUID only drives the user lookup and the row filter.
    ''' </summary>
    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        '*************************************************
        'Create a new CacheItem instance for the caller
        '*************************************************
        Dim requestedCacheItem As New CacheItem(ClientInvoiceID)
        With requestedCacheItem
            .ProcName = "usp_GetClientInvoiceFile_WebList"

            .RootName = "ClientInvoiceFile_WebList" 'Only applicable where we want to get ALL objects but we don't so we'll set it to something meaningless
            .RootDisplayName = "ClientInvoiceFile_WebList"
        End With

        '***************************************************************
        'CustomerID will only have a value if the caller is APS.Web 
        'The WebUID will have the value to allow us to resolve CustomerID 
        '***************************************************************
        Dim customerID As String = Nothing

        '**************************************************************
        'At this point the requestedCacheItem instance has the following
        'properties populated:
        '   [ProcName, ClientInvoiceID]
        'Other properties have their default values until overriden
        'by cache item properties
        '**************************************************************
        APSV.LastActivityDateTime = DateTime.Now
        ' The outer Finally hides the hourglass on every exit, including the early returns and
        ' cache hits where it was never shown.
        Try
            ' A web call without WebUID returns an item with no data at once; nothing is queried
            ' or cached.
            If APSV.IsWeb AndAlso WebUID Is Nothing Then
                '**************************************************************************************************************
                'FUNCTIONALITY RESERVED FOR APS.Web 
                'Customer specific environments do not send a WebUID but we have to avoid complex queries executing for the
                '30-40 users that may simultaneously send a request
                'We'll find the most complex (most expensive) contextual query and assign that ID ahead of time 
                'with a corresponding CacheExpiryMins in the right balance that we can afford to serve that housekeeping 
                'linq data and not overwork the processors or sql server for all requests
                '**************************************************************************************************************
                requestedCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return requestedCacheItem
            End If

            If WebUID IsNot Nothing Then
                Dim getUserCacheItem As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' On failure customerID is still Nothing and the lookup's error message is passed
                ' on; on success customerID is read from the first row only.
                If Not getUserCacheItem.Success = True Then
                    requestedCacheItem.Finalise(customerID, Nothing, getUserCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return requestedCacheItem
                Else
                    '**********************************************************************************************
                    'User has to be related in RowSecurity to one or more Customers and the customer needs to be 
                    'active in order login 
                    'The customerID will be be one of the active tickets for the user. 
                    'If the user has another active ticket then this user can act on behalf of any customer with the
                    'active ticket. However this implementation is relevant to the customerID for the ticket
                    'instantiating the request and that customerID is the only customer data the user can see
                    '**********************************************************************************************
                    customerID = getUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            '**********************************************************************************************
            'Expired caches are only removed when [Get] is invoked
            '**********************************************************************************************
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
            Next

            ' Newest expiry first, so when several entries share a key the most recently loaded
            ' one is served.
            For Each cacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cacheItem.IsMaxRows Then
                    '******************************************************************************************************************************************
                    'When a cacheItem IsMaxRows, each get request is for a specific row which may or may not already be in the cache
                    '******************************************************************************************************************************************
                    If Not cacheItem.ClientInvoiceID.ExactMatch(ClientInvoiceID) Then
                        Continue For
                    Else
                        requestedCacheItem = cacheItem
                        Exit For
                    End If
                Else
                    '******************************************************************************************************************************************
                    'Where IsMaxRows is false then if we find a match here we know that it is already in the cache so we exit
                    '******************************************************************************************************************************************
                    If cacheItem.ClientInvoiceID.ExactMatch(ClientInvoiceID) Then
                        requestedCacheItem = cacheItem
                        Exit For
                    End If
                End If
            Next

            ' Cached entries always carry MasterData, because they are added only after the table
            ' is assigned; Nothing here means no match was found.
            If requestedCacheItem.MasterData Is Nothing Then
                '***********************************************************************************************************
                'Since we don't find a match and passed the contextual check if applicable, then we need to go to the database
                '***********************************************************************************************************
                requestedCacheItem.CacheItemID = DateTime.Now.Ticks
                ' All three settings share key 22420, so changing that entry changes timeout,
                ' expiry and row cap together.
                requestedCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceFile_WebList)
                requestedCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceFile_WebList)
                requestedCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceFile_WebList)

                Dim appDB As New Connection
                Dim cmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                '*******************************************************************************
                'requestStartTick indicates SQL processing start. The difference in ticks 
                'between requestStartTick and SQL end will result in the time taken to execute
                '*******************************************************************************
                Dim requestStartTick As Long = DateTime.Now.Ticks
                ' Parameters keeps its own list and the command gets a second list from another
                ' read, so no SqlParameter is added to two collections.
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

                    ' CommandTimeout is in seconds, and a QueryTimeout of 0 lets the query run
                    ' without limit.
                    cmd = New SqlCommand With {
                        .Connection = appDB.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = requestedCacheItem.QueryTimeout,
                        .CommandText = requestedCacheItem.ProcName
                    }

                    cmd.Parameters.AddRange(requestedCacheItem.SQLParameters.ToArray)

                    dataAdapter.SelectCommand = cmd
                    ' Constraints and index upkeep are paused during the fill; EndLoadData checks
                    ' them again and can throw, which the general handler below records.
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    Dim rowCount As Integer = dataTable.Rows.Count
                    ' Rows beyond the cap are dropped: with MaxRows 500 and 650 rows returned, the
                    ' first 500 are kept and IsMaxRows is set.
                    If rowCount > requestedCacheItem.MaxRows Then
                        requestedCacheItem.IsMaxRows = True

                        '**********************************************************************************
                        'Take the first nn rows up to the MaxRows value. Linq.Take value type is Integer
                        '**********************************************************************************
                        dataTable = dataTable.AsEnumerable.Take(requestedCacheItem.MaxRows).CopyToDataTable
                    End If

                    requestedCacheItem.MasterData = dataTable

                    ' Reached only when opening, filling and trimming succeeded, so a failed load
                    ' is never cached and the next call goes back to the database.
                    CacheItemList.Add(requestedCacheItem)

                    requestedCacheItem.Finalise(customerID, requestStartTick, Nothing, Nothing, Nothing, False)
                Catch sqlException As SqlException
                    ' The SqlException handler must stay ahead of the general one, or the general
                    ' handler would take it and pass it to Finalise in the wrong slot.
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

                ' A failed load returns the item itself, skipping both the max-rows handler and
                ' the row filter.
                If Not requestedCacheItem.Success Then
                    '*********************************************************
                    'Got the data but some contextual problem prevents return
                    '*********************************************************
                    Return requestedCacheItem
                End If
            End If

            ' This also runs on cache hits, so the handler fires every time a trimmed entry is
            ' served.
            If requestedCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(requestedCacheItem)
            End If

            ' The caller gets a new item with its own table, so edits to it never reach the cached
            ' entry.
            Return requestedCacheItem.ApplyLinq(WebUID)

        Finally
            '**********************************************************************************
            'This is a finally block and will execute irrespective of try catch branches taken 
            '**********************************************************************************
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class
End Namespace

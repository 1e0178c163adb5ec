Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_FailedInWarranty_ReportList
''' <summary>
''' SalesOrderLine_FailedInWarranty_ReportList API
''' </summary>
''' <remarks></remarks>
Public Class API
#Region "Constructor"
    ''' <summary>
    ''' Constructor for the SalesOrderLine_FailedInWarranty_ReportList API
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(appDbCredentials As AppDBCredentials)
        ' The cache lives on this instance, so callers only reuse earlier results if they keep the
        ' same API object.
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Database connection properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Internal Properties"
    ''' <summary>
    ''' The collection of loaded cache items.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' The name of the cached entity.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CacheName As String = "SalesOrderLine_FailedInWarranty_ReportList"
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Check if the cache item exists.
    ''' </summary>
    ''' <param name="id">The cache item ID.</param>
    ''' <returns>A boolean value indicating if the cache item exists.</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. IDs come from Date.Now.Ticks, so
            ' two items sharing an ID make this return False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Get the SalesOrderLine_FailedInWarranty_ReportList.
    ''' </summary>
    ''' <param name="SalesOrderID">Search parameter</param>
    ''' <returns>
    ''' A cache item containing the SalesOrderLine_FailedInWarranty_ReportList rows matching the specified search parameters.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem

        ' This new item is the result unless a cached item matches. Its MasterData is Nothing, and
        ' that is what starts the database fetch below.
        Dim item As New CacheItem(SalesOrderID)

        'The name of the stored procedure to retrieve the data from the database.
        item.ProcName = "usp_GetSalesOrderLine_FailedInWarranty_ReportList"

        '---------------------------------------------------------------------------------------
        'Example of getting parameterised data from cache (Client Dataset)...

        'The root name given to the marshalled data.
        item.RootName = "SalesOrderLine_FailedInWarranty_ReportList"
        'The root display name, that will be shown in actions and filters.
        item.RootDisplayName = "SalesOrderLine_FailedInWarranty_ReportList"

        '---------------------------------------------------------------------------------------
        '---------------------------------------------------------------------------------------

        'Create a logging identifier to track thie DAL request.
        Dim logId As String = Nothing

        'Update the DAL last activity.
        APSV.LastActivityDateTime = Date.Now

        Try
            'Remove any expired cache items...
            For i As Integer = 1 To CacheItemList.Count
                Dim cachedItem As CacheItem = Nothing
                If CacheItemList.TryTake(cachedItem) AndAlso cachedItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(cachedItem)
            Next

            'Get the latest cache item that is the most current and can satisfy the query,
            'i.e. has all the required rows in its remit...
            '-----------------------------------------------------------------------------------------------
            'If the search could be for data that falls into a sub-section of a bigger data set,
            'then the name of the parameters need to be specified in the where clause for the 'ExactMatch' function...
            '-----------------------------------------------------------------------------------------------
            For Each cachedItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
                ' This report has no flags to narrow locally, so both branches need an exact
                ' SalesOrderID match. A truncated set is reused as well, and the max-rows handler
                ' runs again for it.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                        item = cachedItem
                        Exit For
                    End If
                Else
                    ' The matched cached item itself is returned, not a copy, so a caller changing
                    ' its MasterData changes what later callers receive.
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                        item = cachedItem
                        Exit For
                    End If
                End If
            Next

            'If the cache has no data then get it from database...
            If item.MasterData Is Nothing Then

                '------------------------------------------------------------------------------------------------------------
                'Set the unique cache item ID which will be used to distinguish cache items in the cache
                'and cache expiry in minutes...
                item.CacheItemID = Date.Now.Ticks
                '------------------------------------------------------------------------------------------------------------
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedInWarranty_ReportList)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedInWarranty_ReportList)
                ' MaxRows is nullable. If it has no value, the comparison below gives Nothing,
                ' which If treats as False, so no truncation happens.
                item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_FailedInWarranty_ReportList)

                Dim db As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                Dim ts As Long = Date.Now.Ticks

                ' SQLParameters builds new SqlParameter objects on each read. That keeps these
                ' separate from the ones added to the command, since a SqlParameter can belong to
                ' only one parameter collection.
                item.Parameters = item.SQLParameters 'Get the SQL parameters.

                Try
                    ' The hourglass is shown only when the database is hit. The outer Finally
                    ' hides it on every exit.
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so that the general catch records
                    ' it, rather than the method returning early.
                    If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(db.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = db.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName
                    }
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    ' Loading with BeginLoadData suspends notifications, index upkeep and
                    ' constraints during Fill. EndLoadData reapplies the constraints and can throw
                    ' if the rows break them.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Check if the max number of rows returned has been exceeded...
                    Dim RowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500, a result of 620 rows is cut to 500 and flagged. A
                    ' result of exactly 500 rows is not flagged.
                    If RowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        ' CopyToDataTable throws on an empty sequence. With MaxRows 0 this fails,
                        ' and the general catch records the fetch as unsuccessful.
                        dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable()
                    End If

                    '------------------------------------------------------------------------
                    'Add the dataset returned by the stored procedure to the DAL cache...

                    'Add the client dataset to the cache item.
                    item.MasterData = dt

                    'Add the cache item to the collection of DAL cache items.
                    CacheItemList.Add(item)

                    'Update the DAL request instance and diagnostics backplane.
                    item.Finalise(logId, ts, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException

                    'Update the DAL request instance and diagnostics backplane.
                    item.Finalise(logId, ts, Nothing, Nothing, sqlex, False)

                Catch ex As Exception

                    'Update the DAL request instance and diagnostics backplane.
                    item.Finalise(logId, ts, Nothing, ex, Nothing, False)

                Finally
                    If db IsNot Nothing Then db.CloseConn()
                    db.Dispose()
                    da.Dispose()
                End Try

                'Exit the function if there was an exception retrieving the data.
                If Not item.Success Then Return item
            End If

            '**************************************************************
            '>>>Show warning message if max rows is exceeded.
            If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
            '**************************************************************
            Return item
        Finally
            ' This runs on every exit, including cache hits where the hourglass was never shown,
            ' and the early return after a failed fetch.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace

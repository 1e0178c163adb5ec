' Serves the processing-complete report for one sales order through an in-memory cache held by
' each API instance. Get first drops expired entries, then looks for a cached entry whose
' SalesOrderID matches the request. On a hit that cached object is returned as is. On a miss it
' runs the stored procedure with the injected credentials, trims the rows to the configured
' maximum, caches the new entry and returns it. The APSV callbacks let the host show progress and
' react to truncated results.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_ProcessingComplete_ReportList
Public Class API

    ''' <summary>
    ''' Holds the credentials that every cache miss uses to open its connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Base cache item collection - where all data is cached
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' Unique name for this stored proc -  this is appended to the Cache Item key 
    ''' </summary>
    Friend Property CacheName As String = "SalesOrderLine_ProcessingComplete_ReportList"

    ''' <summary>
    ''' Determine whether cache exists - referencing unique cache id 
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries this id, so zero or several matches
            ' both give False.
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    ''' <summary>
    ''' users must inject App DB credentials to utilise ADO
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' SalesOrderLine_ProcessingComplete_ReportList
    ''' </summary>
    Public Function [Get](Optional ByVal SalesOrderID? As Integer = Nothing) As CacheItem


        ' Starts as a fresh entry keyed by the request and is replaced below if a cached entry
        ' matches, so a Nothing MasterData later marks a cache miss.
        Dim newCacheItem As New CacheItem(SalesOrderID)
        newCacheItem.ProcName = "usp_GetSalesOrderLine_ProcessingComplete_ReportList"
        newCacheItem.RootName = "SalesOrderLine_ProcessingComplete_ReportList"
        newCacheItem.RootDisplayName = "SalesOrderLine_ProcessingComplete_ReportList"


        Dim strErr As String = Nothing
        Dim thisTime As Long

        '----------------------------------------------------------------------------------------------
        ' default set the last activity
        '----------------------------------------------------------------------------------------------
        APSV.LastActivityDateTime = Date.Now

        ' The outer Try makes the Finally hide the progress indicator on every exit, whether a
        ' cache hit, an early return or an exception.
        Try

            '----------------------------------------------------------------------------------------------
            ' Clear cache of expired items
            '----------------------------------------------------------------------------------------------
            For i As Integer = 1 To CacheItemList.Count
                Dim itm As CacheItem = Nothing
                ' The loop runs Count times, and the collection's default queue order puts
                ' re-added items at the back, so each entry is taken once. It is put back only
                ' while ExpiryDateTime is still in the future, so an entry expiring exactly now is
                ' dropped.
                If CacheItemList.TryTake(itm) AndAlso itm.ExpiryDateTime > Date.Now Then CacheItemList.Add(itm)
            Next

            '----------------------------------------------------------------------------------------------------------------------
            ' Check if we have a good record in the cache and if we do serve it to the user
            '----------------------------------------------------------------------------------------------------------------------
            For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)

                ' Entries are tried latest-expiring first, so the freshest match wins; a truncated
                ' entry is reused only when GeneralHelpers.ExactMatch accepts its SalesOrderID,
                ' and is otherwise skipped.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        newCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                    ' A hit hands back the cached object itself, so the caller and the cache share
                    ' the same instance.
                    newCacheItem = item
                    Exit For
                End If
            Next

            If newCacheItem.MasterData Is Nothing Then

                ' The creation time in ticks becomes the id that CacheExists looks up.
                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingComplete_ReportList)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingComplete_ReportList)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingComplete_ReportList)

                Dim db As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable


                thisTime = DateTime.Now.Ticks
                ' Stores the parameter list on the entry; the getter builds a new list each time
                ' it is read, and the command below reads it again.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    ' Shown only on a miss, while the hide call in the outer Finally also runs on
                    ' hits.
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is thrown with the connection's error text, so it reaches
                    ' Finalise by the same path as query errors.
                    If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

                    cmd = New SqlCommand With {
                        .Connection = db.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = newCacheItem.QueryTimeout,
                        .CommandText = newCacheItem.ProcName
                    }

                    cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count

                    'set IsMaxRows flag and copy only upto the number of maxrows which were originally requested
                    If rowCount > newCacheItem.MaxRows Then
                        ' A Nothing MaxRows makes the comparison above not True, so nothing is
                        ' trimmed. Example: with MaxRows 500 and 620 rows returned, IsMaxRows is
                        ' set and only the first 500 rows are kept.
                        newCacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    newCacheItem.MasterData = dt
                    ' Only a fill that reaches this line is cached; any earlier failure skips the
                    ' Add and goes straight to Finalise with the exception.
                    CacheItemList.Add(newCacheItem)
                    newCacheItem.Finalise(strErr, thisTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    ' SqlException and other exceptions are passed in different Finalise argument
                    ' positions.
                    newCacheItem.Finalise(strErr, thisTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    newCacheItem.Finalise(strErr, thisTime, Nothing, ex, Nothing, False)

                Finally

                    If db IsNot Nothing Then db.CloseConn()
                    db.Dispose()
                    da.Dispose()

                End Try


                ' A failed entry is returned without the max-rows callback, and the caller reads
                ' Success on it.
                If Not newCacheItem.Success Then Return newCacheItem

            End If

            ' Raised for cache hits and fresh loads alike whenever the entry was truncated.
            If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

            Return newCacheItem

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class

End Namespace

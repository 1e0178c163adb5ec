' Serves the processing-destruction list through an in-memory cache held by each API instance. The
' list can be filtered by date range, consignment client and optional asset, contract and service
' filters. Get prunes expired entries, then reuses a cached entry whose dates and client match and
' whose optional filters are either the same or were left unset, because such an entry holds a
' superset of the requested rows. On a miss it runs the stored procedure with all seven values,
' trims the rows to the configured maximum and caches the result. Every call that does not fail
' returns the output of CacheItem.ApplyLinq: a new item filtered in memory to the requested asset,
' contract and service values.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices

Namespace Silos.SalesOrderLine_ProcessingDestructionList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Base cache item collection - where all data is cached
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' Unique name for this stored proc -  this is appended to the Cache Item key 
    ''' </summary>
    Friend Property CacheName As String = "SalesOrderLine_ProcessingDestructionList"

    ''' <summary>
    ''' Determine whether cache exists - referencing unique cache id 
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Counts entries with this id, and only exactly one gives True.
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
    ''' SalesOrderLine_ProcessingDestructionList
    ''' </summary>
    Public Function [Get](Optional ByVal DateFrom? As Date = Nothing, Optional ByVal DateTo? As Date = Nothing, Optional ByVal AssetModelID? As Integer = Nothing, Optional ByVal AssetTypeID? As Integer = Nothing, Optional ByVal ConsignmentClientID? As Integer = Nothing, Optional ByVal ServiceContractID? As Integer = Nothing, Optional ByVal ServiceTypeID? As Integer = Nothing) As CacheItem


        ' Holds the seven request values as its key; if no cached entry matches, this object is
        ' the one that gets queried and cached.
        Dim newCacheItem As New CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)
        newCacheItem.ProcName = "usp_GetSalesOrderLine_ProcessingDestructionList"
        newCacheItem.RootName = "SalesOrderLine_ProcessingDestructionList"
        newCacheItem.RootDisplayName = "SalesOrderLine_ProcessingDestructionList"


        Dim strErr As String = Nothing
        Dim thisTime As Long

        '----------------------------------------------------------------------------------------------
        ' default set the last activity
        '----------------------------------------------------------------------------------------------
        APSV.LastActivityDateTime = Date.Now

        Try

            '----------------------------------------------------------------------------------------------
            ' Clear cache of expired items
            '----------------------------------------------------------------------------------------------
            For i As Integer = 1 To CacheItemList.Count
                Dim itm As CacheItem = Nothing
                ' Each entry is taken once and re-added only while it has not yet expired, so
                ' expired entries leave the cache here.
                If CacheItemList.TryTake(itm) AndAlso itm.ExpiryDateTime > Date.Now Then CacheItemList.Add(itm)
            Next

            '----------------------------------------------------------------------------------------------------------------------
            ' Check if we have a good record in the cache and if we do serve it to the user
            '----------------------------------------------------------------------------------------------------------------------
            For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)

                If item.IsMaxRows Then
                    ' A truncated entry may lack rows that a narrower query would return, so it is
                    ' reused only when all seven values match exactly; otherwise the next entry is
                    ' tried.
                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID) Then
                        newCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                ' An untruncated entry still needs exact DateFrom, DateTo and ConsignmentClientID
                ' matches, because ApplyLinq cannot refilter on those.
                If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                    ' For the four filters that ApplyLinq reapplies, an entry cached with the
                    ' filter unset holds every row and is accepted. Example: an entry cached with
                    ' AssetTypeID Nothing serves a request for AssetTypeID 5, and ApplyLinq then
                    ' keeps only rows whose ASSETTYPEID is 5.
                    If item.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                        If item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                            If GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                                If item.ServiceContractID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                                    If item.ServiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID) Then
                                        newCacheItem = item
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Cache miss: settings for this procedure come from APSV.DataLayer, and the entry is
            ' then filled from the database.
            If newCacheItem.MasterData Is Nothing Then

                ' The tick count becomes the id that CacheExists searches for.
                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingDestructionList)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingDestructionList)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingDestructionList)

                Dim db As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable


                thisTime = DateTime.Now.Ticks
                ' Stores the parameter list on the entry; the getter builds a new list on every
                ' read.
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is thrown, so the connection error reaches Finalise like any
                    ' other exception.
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
                        ' trimmed. With MaxRows 1000 and 1200 rows, the first 1000 are kept and
                        ' IsMaxRows is set.
                        newCacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    newCacheItem.MasterData = dt
                    ' Only a successful fill is cached, and the entry keeps the request's filter
                    ' values, which decide whether later requests can reuse it.
                    CacheItemList.Add(newCacheItem)
                    newCacheItem.Finalise(strErr, thisTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    ' SqlException and other exceptions go to different Finalise argument
                    ' positions.
                    newCacheItem.Finalise(strErr, thisTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    newCacheItem.Finalise(strErr, thisTime, Nothing, ex, Nothing, False)

                Finally

                    If db IsNot Nothing Then db.CloseConn()
                    db.Dispose()
                    da.Dispose()

                End Try


                ' A failed entry is returned unfiltered and without the max-rows callback.
                If Not newCacheItem.Success Then Return newCacheItem

            End If

            ' The callback receives the cached, unfiltered entry, not the filtered item returned
            ' below.
            If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

            ' Filtering runs on hits and misses alike and produces a new item, so the cached
            ' entry's rows and filter values are not modified. Exceptions from ApplyLinq still
            ' pass through the Finally below.
            Return newCacheItem.ApplyLinq(AssetModelID, AssetTypeID, ServiceContractID, ServiceTypeID)

        Finally
            ' Runs on every exit, including cache hits where the indicator was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class

End Namespace

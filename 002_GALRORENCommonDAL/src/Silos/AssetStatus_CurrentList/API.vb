' Serves AssetStatus_CurrentList data through a per-instance cache of result items held in a
' thread-safe collection. Get first drops expired items, then looks for a cached item whose
' filters cover the request. It runs usp_GetAssetStatus_CurrentList only when no cached item
' supplies data. A fetched table is capped at the configured row limit and added to the cache.
' Fetched or cached, the data is then passed through ApplyLinq, and busy and row-limit events go
' through optional APSV delegates.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.VisualBasic.CompilerServices
Imports GALROREN.Common.DAL.Silos.AssetStatus
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.AssetStatus_CurrentList
Public Class API
    ''' <summary>
    ''' Credentials used for every database connection this instance opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by all calls on this instance. With BlockingCollection's default queue ordering,
    ''' TryTake removes the oldest entry and Add appends at the end.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetStatus_CurrentList"

    ''' <summary>
    ''' True only when exactly one cached item has the ID; no match or a duplicate ID gives False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
        Optional ByVal AssetStatusID As Integer? = Nothing,
            Optional ByVal AssetTypeID As Integer? = Nothing,
        Optional ByVal ConsignmentClientID As Integer? = Nothing,
        Optional ByVal OwnerClientID As Integer? = Nothing,
        Optional ByVal IsNotPendingDelivery As Boolean = False,
        Optional ByVal ServiceTypeID As Integer? = Nothing,
        Optional ByVal ConsignmentArrivalFromDate As Date? = Nothing,
        Optional ByVal ConsignmentArrivalToDate As Date? = Nothing,
        Optional ByVal ProcessingCompleteFromDate As Date? = Nothing,
        Optional ByVal ProcessingCompleteToDate As Date? = Nothing,
        Optional ByVal AssetModelID As Integer? = Nothing,
        Optional ByVal ManufacturerID As Integer? = Nothing) As CacheItem

        ' The request item carries all twelve filters and becomes the database query when no
        ' cached item is chosen.
        Dim result As CacheItem = New CacheItem(AssetStatusID, AssetTypeID, ConsignmentClientID, OwnerClientID, IsNotPendingDelivery, ServiceTypeID, ConsignmentArrivalFromDate, ConsignmentArrivalToDate, ProcessingCompleteFromDate, ProcessingCompleteToDate, AssetModelID, ManufacturerID)
        result.ProcName = "usp_GetAssetStatus_CurrentList"
        result.RootName = "AssetStatus_CurrentList"
        result.RootDisplayName = "AssetStatus_CurrentList"

        Dim jobName As String = Nothing
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Counting first makes the loop take each item present at the start once, provided no
            ' other thread changes the collection meanwhile. Example: with three items, one of
            ' them expired, three takes re-add two.
            Dim itemCount As Integer = Me.CacheItemList.Count
            For itemIndex As Integer = 1 To itemCount
                Dim takenItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
                    Me.CacheItemList.Add(takenItem)
                End If
            Next

            ' Items that expire latest are tried first, so the first match wins among several
            ' candidates.
            For Each cachedItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A capped item holds only part of its query's rows, so it is reused only when all
                ' twelve filters match exactly; otherwise it is skipped.
                If cachedItem.IsMaxRows = True Then
                    If ExactMatch(cachedItem.AssetStatusID, AssetStatusID) = False OrElse
            ExactMatch(cachedItem.AssetTypeID, AssetTypeID) = False OrElse
        ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) = False OrElse
        ExactMatch(cachedItem.OwnerClientID, OwnerClientID) = False OrElse
        ExactMatch(cachedItem.IsNotPendingDelivery, IsNotPendingDelivery) = False OrElse
        ExactMatch(cachedItem.ServiceTypeID, ServiceTypeID) = False OrElse
        ExactMatch(cachedItem.ConsignmentArrivalFromDate, ConsignmentArrivalFromDate) = False OrElse
        ExactMatch(cachedItem.ConsignmentArrivalToDate, ConsignmentArrivalToDate) = False OrElse
        ExactMatch(cachedItem.ProcessingCompleteFromDate, ProcessingCompleteFromDate) = False OrElse
        ExactMatch(cachedItem.ProcessingCompleteToDate, ProcessingCompleteToDate) = False OrElse
        ExactMatch(cachedItem.AssetModelID, AssetModelID) = False OrElse
        ExactMatch(cachedItem.ManufacturerID, ManufacturerID) = False Then
                        Continue For
                    Else
                        'we have our match
                        result = cachedItem
                        Exit For
                    End If
                End If


                'For Unfiltered based on a filtered set, always return Items from cache with the biggest set that we have
                If cachedItem.AssetStatusID Is Nothing OrElse ExactMatch(cachedItem.AssetStatusID, AssetStatusID) Then
                    If cachedItem.AssetTypeID Is Nothing OrElse ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                        If ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso
                    ExactMatch(cachedItem.OwnerClientID, OwnerClientID) Then

                            If cachedItem.IsNotPendingDelivery = False OrElse cachedItem.IsNotPendingDelivery = IsNotPendingDelivery Then
                                If ExactMatch(cachedItem.ServiceTypeID, ServiceTypeID) AndAlso
                        ExactMatch(cachedItem.ConsignmentArrivalFromDate, ConsignmentArrivalFromDate) AndAlso
                        ExactMatch(cachedItem.ConsignmentArrivalToDate, ConsignmentArrivalToDate) AndAlso
                        ExactMatch(cachedItem.ProcessingCompleteFromDate, ProcessingCompleteFromDate) AndAlso
                        ExactMatch(cachedItem.ProcessingCompleteToDate, ProcessingCompleteToDate) AndAlso
                        ExactMatch(cachedItem.AssetModelID, AssetModelID) AndAlso
                        ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
                                    result = cachedItem
                                    Exit For 'we have our match
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The database is queried only when the chosen item holds no MasterData.
            If result.MasterData Is Nothing Then

                ' The clock's tick count gives the new item its ID, and the same clock supplies
                ' the query thread ID below.
                result.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row limit all come from the data layer's settings for this
                ' procedure.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStatus_CurrentList)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStatus_CurrentList)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStatus_CurrentList)
                Dim dbConnection As New Connection
                Dim SQLCmd As SqlCommand
                Dim SQLAdapter As New SqlDataAdapter
                Dim SQLDataTable As New DataTable

                Dim queryThreadID As Long = DateTime.Now.Ticks

                ' Keeps a parameter set on the item; a separate set is built for the command
                ' below.
                result.Parameters = result.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    ' A failed open throws with the connection's error text, which the general
                    ' catch passes to Finalise.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    SQLCmd = New SqlCommand() With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }

                    SQLCmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    SQLAdapter.SelectCommand = SQLCmd

                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' during Fill, and EndLoadData restores them.
                    SQLDataTable.BeginLoadData()
                    SQLAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()

                    ' Example: with MaxRows 1000 and 1200 rows returned, the first 1000 are kept
                    ' and the item is marked capped, which limits its later reuse to exact
                    ' matches.
                    If SQLDataTable.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        SQLDataTable = SQLDataTable.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = SQLDataTable

                    ' Cached only when nothing above threw, so a failed query never enters the
                    ' cache.
                    Me.CacheItemList.Add(result)

                    result.Finalise(jobName, queryThreadID)
                Catch SQLEx As SqlException
                    ' SQL errors and other errors go to separate Finalise arguments.
                    result.Finalise(jobName, queryThreadID, , , SQLEx)
                Catch ex As Exception
                    result.Finalise(jobName, queryThreadID, , ex, )
                Finally
                    ' Runs whether or not the query succeeded, releasing the connection and the
                    ' adapter.
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                    SQLAdapter.Dispose()
                End Try

                ' A failed item is returned as it is, without going through ApplyLinq.
                If result.Success = False Then
                    Return result
                End If

            End If

            ' Also raised when a capped item is reused from the cache.
            If result.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(result)
            End If

            ' Passes status, type and pending-delivery to ApplyLinq; these are the three filters
            ' the cache lookup allowed to differ.
            Return result.ApplyLinq(AssetStatusID, AssetTypeID, IsNotPendingDelivery)

        Finally
            ' Hides the hourglass on every exit from the lookup, including the early return and
            ' exceptions.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace

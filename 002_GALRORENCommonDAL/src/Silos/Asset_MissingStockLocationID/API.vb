' Answers asset queries filtered by up to fourteen optional values, serving them from an in-memory
' cache before falling back to a stored procedure. Each call to Get first drops expired entries
' from the shared CacheItemList and then looks for a cached item whose filters can cover the
' request. If none fits, it runs the procedure, caps the rows at MaxRows, adds the new item to the
' list and records the outcome with Finalise. Cache hits and fresh loads both pass through
' ApplyLinq, which narrows the rows to the requested filters, while failed loads are returned
' unfiltered.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.Asset_MissingStockLocationID

    Public Class API

        ''' <summary>
        ''' Used only when opening the database connection for a cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance, and the expiry pass takes items out and puts
        ''' them back.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Asset_MissingStockLocationID"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so both zero and duplicate IDs give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(c) c.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A filter left as Nothing means no restriction. The result is either a narrowed cache
        ''' item or, when the database call fails, the faulted item itself.
        ''' </summary>
        Public Function [Get](Optional AssetModelID As Integer? = Nothing,
                             Optional AssetSerialNo As String = Nothing,
                             Optional AssetTypeID As Integer? = Nothing,
                             Optional ConsignmentClientID As Integer? = Nothing,
                             Optional OwnerClientID As Integer? = Nothing,
                             Optional LastProcessedByUID As Integer? = Nothing,
                             Optional LastProcessedDateFrom As Date? = Nothing,
                             Optional LastProcessedDateTo As Date? = Nothing,
                             Optional LocationID As Integer? = Nothing,
                             Optional ModelGroupID As Integer? = Nothing,
                             Optional ServiceContractID As Integer? = Nothing,
                             Optional FilterAssetStatusID As Integer? = Nothing,
                             Optional ReturnReasonID As Integer? = Nothing,
                             Optional WorkflowTypeID As Integer? = Nothing) As CacheItem

            ' Starts as the request object and is replaced by the first matching cached item in
            ' the search loop.
            Dim newCacheItem As New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID,
                                              OwnerClientID, LastProcessedByUID, LastProcessedDateFrom, LastProcessedDateTo,
                                              LocationID, ModelGroupID, ServiceContractID, FilterAssetStatusID, ReturnReasonID,
                                              WorkflowTypeID) With {
                    .ProcName = "usp_GetAsset_MissingStockLocationID",
                    .RootName = "Asset_MissingStockLocationID",
                    .RootDisplayName = "Asset_MissingStockLocationID"
                }

            ' Never assigned in this method, so every Finalise call here receives Nothing.
            Dim assignedUsername As String = Nothing

            ' Updated on every call, including cache hits.
            APSV.LastActivityDateTime = Date.Now

            ' The Finally makes HideDALHourGlass run on every exit, including the early return of
            ' a faulted item.
            Try
                'First,  remove objects from the cache list that have expired...
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs once per item counted at the start. If another thread empties
                    ' the collection first, TryTake fails and the loop stops early. For example,
                    ' with three items and one expired, two are taken and added back.
                    Dim takenItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(takenItem) Then Exit For
                    ' The comparison is strict, so an item whose expiry equals the current time is
                    ' dropped.
                    If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                'Next,  attempt to find a suitable cache item...
                For Each item In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
                    ' A truncated (MaxRows) item must match all fourteen filters because it holds
                    ' only part of its query. Any other item can accept a filter it left as
                    ' Nothing, since its rows are a superset that ApplyLinq narrows later. For
                    ' example, a cached item with no LocationID can serve a request for LocationID
                    ' 5.
                    If item.IsMaxRows Then
                        'MaxRows is a special case and requires an exact match on filters (we can't use a cache that only held a subset of a previous query!)...
                        If (
                            Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) OrElse
                            Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) OrElse
                            Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse
                            Not GeneralHelpers.ExactMatch(item.OwnerClientID, OwnerClientID) OrElse
                            Not GeneralHelpers.ExactMatch(item.LastProcessedByUID, LastProcessedByUID) OrElse
                            Not GeneralHelpers.ExactMatch(item.LastProcessedDateFrom, LastProcessedDateFrom) OrElse
                            Not GeneralHelpers.ExactMatch(item.LastProcessedDateTo, LastProcessedDateTo) OrElse
                            Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) OrElse
                            Not GeneralHelpers.ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) OrElse
                            Not GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID)
                           ) Then
                            Continue For
                        End If
                    Else
                        ' The same pattern repeats below: a filter is only checked when the cached
                        ' item set it.
                        If Not item.AssetModelID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                            Continue For
                        End If
                        If Not item.AssetSerialNo Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
                            Continue For
                        End If
                        If Not item.AssetTypeID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                            Continue For
                        End If
                        If Not item.ConsignmentClientID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                            Continue For
                        End If
                        If Not item.OwnerClientID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.OwnerClientID, OwnerClientID) Then
                            Continue For
                        End If
                        If Not item.LastProcessedByUID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.LastProcessedByUID, LastProcessedByUID) Then
                            Continue For
                        End If
                        ' The date range is always compared, even when the cached item left it as
                        ' Nothing, because ApplyLinq is not given the dates and could not narrow
                        ' by them.
                        If (
                            Not GeneralHelpers.ExactMatch(item.LastProcessedDateFrom, LastProcessedDateFrom) OrElse
                            Not GeneralHelpers.ExactMatch(item.LastProcessedDateTo, LastProcessedDateTo)
                            ) Then
                            Continue For
                        End If
                        If Not item.LocationID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                            Continue For
                        End If
                        If Not item.ModelGroupID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) Then
                            Continue For
                        End If
                        If Not item.ServiceContractID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                            Continue For
                        End If
                        ' Always compared, for the same reason: FilterAssetStatusID is not passed
                        ' to ApplyLinq.
                        If Not GeneralHelpers.ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) Then
                            Continue For
                        End If
                        If Not item.ReturnReasonID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then
                            Continue For
                        End If
                        If Not item.WorkflowTypeID Is Nothing AndAlso
                           Not GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) Then
                            Continue For
                        End If
                    End If

                    'If we reach this point we have a candidate...!
                    newCacheItem = item
                    ' Items are scanned from latest to earliest expiry, so the first match is the
                    ' one with the latest expiry.
                    Exit For
                Next

                ' Items only enter the list after MasterData is assigned, so Nothing here means no
                ' cached item was chosen.
                If newCacheItem.MasterData Is Nothing Then
                    'No cache item currently exists,  we need to make a call to the DAL
                    'and store a new cache item in the list to return...

                    newCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are read per procedure from the data layer.
                    newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_MissingStockLocationID)

                    newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_MissingStockLocationID)

                    ' MaxRows is nullable. If it is Nothing, the row-count comparison evaluates to
                    ' Nothing, which If treats as False, so no truncation happens.
                    newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_MissingStockLocationID)
                    Dim connection As New Framework.Connection

                    Dim Command As SqlClient.SqlCommand

                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    ' Captured before the connection opens, and passed to Finalise on both success
                    ' and failure.
                    Dim requestTimestamp = Date.Now.Ticks

                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        ' Shown only when the database is queried, but hidden in the outer Finally
                        ' on every path.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an ordinary Exception carrying ConnectionError,
                        ' which the general Catch records through Finalise.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        Command = New SqlClient.SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = newCacheItem.QueryTimeout,
                            .CommandText = newCacheItem.ProcName
                        }

                        Command.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = Command

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows, and EndLoadData restores them.
                        dataTable.BeginLoadData()

                        sqlDataAdapter.Fill(dataTable)

                        dataTable.EndLoadData()

                        ' For example, with MaxRows 1000 and 1500 rows returned, IsMaxRows becomes
                        ' True and only the first 1000 rows are kept. Later requests can then
                        ' reuse the item only on an exact filter match.
                        If dataTable.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            ' If MaxRows is 0, Take yields nothing and CopyToDataTable throws,
                            ' which the general Catch records as a failure.
                            dataTable = dataTable.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        newCacheItem.MasterData = dataTable

                        ' Only a successful fill reaches this point, so failed loads are never
                        ' cached.
                        CacheItemList.Add(newCacheItem)

                        ' The fourth argument carries general exceptions and the fifth carries SQL
                        ' exceptions. Both are Nothing on success.
                        newCacheItem.Finalise(assignedUsername, requestTimestamp, Nothing, Nothing, Nothing, False)

                    Catch SQLEx As SqlClient.SqlException
                        newCacheItem.Finalise(assignedUsername, requestTimestamp, Nothing, Nothing, SQLEx, False)
                    Catch ex As Exception
                        newCacheItem.Finalise(assignedUsername, requestTimestamp, Nothing, ex, Nothing, False)
                    Finally
                        If Not connection Is Nothing Then
                            connection.CloseConn()
                        End If
                        ' The adapter and connection are disposed whether or not the query
                        ' succeeded.
                        connection.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try

                    'If the call failed,  return the faulted cacheitem...
                    If Not newCacheItem.Success Then
                        ' A faulted item is returned before ApplyLinq and the MaxRows handler.
                        Return newCacheItem
                    End If
                End If

                'No LinqFilters here...

                If newCacheItem.IsMaxRows Then
                    'Scenario where the query returned more records than can be stored in the cache object...
                    APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                'Return a cut down cache object that only holds the selected rows...
                Return newCacheItem.ApplyLinq(AssetModelID,
                                                 AssetSerialNo,
                                                 AssetTypeID,
                                                 ConsignmentClientID,
                                                 OwnerClientID,
                                                 LastProcessedByUID,
                                                 LocationID,
                                                 ModelGroupID,
                                                 ServiceContractID,
                                                 ReturnReasonID,
                                                 WorkflowTypeID)

            Finally
                ' Runs for cache hits too, even though the hourglass is only shown on a miss.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace

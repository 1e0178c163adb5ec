' Serves asset list queries through an in-memory cache of stored procedure results held per API
' instance. Get first drops expired cache entries, then looks for a cached result whose filters
' cover the request. On a miss it runs usp_GetAsset_List with the request's filters, caps the rows
' and stores the new entry. Whichever entry is used, its rows are narrowed in memory by ApplyLinq
' using the request's filters, so a broader cached result can serve a narrower request.
' CacheExists lets callers check whether an entry with a given ID is still held.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_List

    Public Class API

        ''' <summary>
        ''' Server, database and login used to open a new connection on each cache miss; set once in
        ''' the constructor and never changed.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Shared by every Get call on this instance. An entry is added only after MasterData has
        ''' been filled, so any entry found here already has data and a cache hit skips the
        ''' database.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Asset_List"


#Region "CacheExists"

        ''' <summary>
        ''' True only when exactly one entry carries the ID. Zero entries, or two entries created in
        ''' the same tick, give False. Expired entries still count until the next Get purges them.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region


#Region "Get"

        Public Function [Get](
        Optional ByVal AssetModelID As Integer? = Nothing,
        Optional ByVal AssetSerialNo As String = Nothing,
        Optional ByVal AssetTypeID As Integer? = Nothing,
        Optional ByVal LocationID As Integer? = Nothing,
        Optional ByVal ManufactureYear As Integer? = Nothing,
        Optional ByVal DeliveryFromDate As Date? = Nothing,
        Optional ByVal DeliveryToDate As Date? = Nothing,
        Optional ByVal FilterAssetStatusID As Integer? = Nothing,
        Optional ByVal ManufacturerID As Integer? = Nothing,
        Optional ByVal BadgeClientID As Integer? = Nothing,
        Optional ByVal LabelClientID As Integer? = Nothing,
        Optional ByVal IsInStorage As Boolean = Nothing,
        Optional ByVal IsNotInStorage As Boolean = Nothing,
        Optional ByVal SalesOrderID As Integer? = Nothing,
        Optional ByVal ConsignmentClientID As Integer? = Nothing,
        Optional ByVal ServiceContractID As Integer? = Nothing,
        Optional ByVal FilterServiceTypeID As Integer? = Nothing,
        Optional ByVal HasNoManufactureYear As Boolean = Nothing,
        Optional ByVal CriticalFailureCategoryID As Integer? = Nothing,
        Optional ByVal InStockHandlingUnitStockLocationName As String = Nothing,
        Optional ByVal InStockStockLocationStockLocationID As Integer? = Nothing,
        Optional ByVal FilterAssetMatchTypeID As Integer? = Nothing,
        Optional ByVal InStockStockLocationName As String = Nothing,
        Optional ByVal InStockStockLocationNo As Integer? = Nothing,
        Optional ByVal CompositeOwnerClientID As Integer? = Nothing,
        Optional ByVal ReturnReasonID As Integer? = Nothing,
        Optional ByVal ModelGroupID As Integer? = Nothing,
        Optional ByVal WorkflowTypeID As Integer? = Nothing) As CacheItem

            ' Starts as a blank entry carrying the request's filters. It is replaced by a cached
            ' entry on a hit, or filled and cached on a miss. Its filter values are what later
            ' requests are matched against.
            Dim defaultCacheItem = New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, LocationID, ManufactureYear, DeliveryFromDate, DeliveryToDate, FilterAssetStatusID, ManufacturerID, BadgeClientID, LabelClientID, IsInStorage, IsNotInStorage, SalesOrderID, ConsignmentClientID, ServiceContractID, FilterServiceTypeID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, FilterAssetMatchTypeID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)
            defaultCacheItem.ProcName = "usp_GetAsset_List"
            defaultCacheItem.RootName = "Asset_List"
            defaultCacheItem.RootDisplayName = "Asset_List"

            Dim errMessage As String = Nothing

            ' Stamped on every call, cache hits included.
            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' A deferred query, so expiry is judged against the clock when Any runs.
                Dim cacheExpiredItems = From item In Me.CacheItemList Where item.ExpiryDateTime <= Date.Now

                If cacheExpiredItems.Any Then
                    Dim takenItem As CacheItem = Nothing
                    ' Takes each entry once and puts back only the unexpired ones. A
                    ' BlockingCollection is backed by a FIFO queue by default, so Count iterations
                    ' visit each original entry once. For example, with entries A, B and C where
                    ' only B has expired: A is taken and re-added, B is taken and dropped, C is
                    ' taken and re-added, leaving 2 entries. The loop stops early if the
                    ' collection empties.
                    For i = 1 To Me.CacheItemList.Count
                        If Not Me.CacheItemList.TryTake(takenItem) Then Exit For
                        If takenItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(takenItem)
                    Next
                End If

                'look in cache
                For Each cacheItemFromCache In (From item In Me.CacheItemList Order By item.ExpiryDateTime Descending)

                    ' Entries are tried from the latest expiry first. A truncated entry holds only
                    ' the first MaxRows rows, so rows the request needs may be missing. It is
                    ' reused only when every filter matches exactly, because the database would
                    ' give that request the same truncated result.
                    If cacheItemFromCache.IsMaxRows Then

                        If Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetModelID, AssetModelID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetSerialNo, AssetSerialNo) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetTypeID, AssetTypeID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.LocationID, LocationID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ManufactureYear, ManufactureYear) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.DeliveryFromDate, DeliveryFromDate) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.DeliveryToDate, DeliveryToDate) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterAssetStatusID, FilterAssetStatusID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ManufacturerID, ManufacturerID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.BadgeClientID, BadgeClientID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.LabelClientID, LabelClientID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.IsInStorage, IsInStorage) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.IsNotInStorage, IsNotInStorage) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.SalesOrderID, SalesOrderID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ConsignmentClientID, ConsignmentClientID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ServiceContractID, ServiceContractID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterServiceTypeID, FilterServiceTypeID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.HasNoManufactureYear, HasNoManufactureYear) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.CriticalFailureCategoryID, CriticalFailureCategoryID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterAssetMatchTypeID, FilterAssetMatchTypeID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationName, InStockStockLocationName) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationNo, InStockStockLocationNo) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.CompositeOwnerClientID, CompositeOwnerClientID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ReturnReasonID, ReturnReasonID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ModelGroupID, ModelGroupID) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.WorkflowTypeID, WorkflowTypeID) _
            Then
                            'cache is still valid

                            defaultCacheItem = cacheItemFromCache
                            ' Leaves the loop with the cached entry. Its MasterData is set, so the
                            ' database step below is skipped.
                            GoTo SkipQueryAndApplyLinq1

                        Else

                            'cache is still valid
                            'continue

                        End If
                    ElseIf (cacheItemFromCache.AssetModelID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetModelID, AssetModelID)) _
            AndAlso (cacheItemFromCache.AssetSerialNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetSerialNo, AssetSerialNo)) _
            AndAlso (cacheItemFromCache.AssetTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.AssetTypeID, AssetTypeID)) _
            AndAlso (cacheItemFromCache.LocationID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.LocationID, LocationID)) _
            AndAlso (cacheItemFromCache.ManufactureYear Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ManufactureYear, ManufactureYear)) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.DeliveryFromDate, DeliveryFromDate) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.DeliveryToDate, DeliveryToDate) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterAssetStatusID, FilterAssetStatusID) _
            AndAlso (cacheItemFromCache.ManufacturerID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ManufacturerID, ManufacturerID)) _
            AndAlso (cacheItemFromCache.BadgeClientID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.BadgeClientID, BadgeClientID)) _
            AndAlso (cacheItemFromCache.LabelClientID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.LabelClientID, LabelClientID)) _
            AndAlso (cacheItemFromCache.IsInStorage = False OrElse cacheItemFromCache.IsInStorage = IsInStorage) _
            AndAlso (cacheItemFromCache.IsNotInStorage = False OrElse cacheItemFromCache.IsNotInStorage = IsNotInStorage) _
            AndAlso (cacheItemFromCache.SalesOrderID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.SalesOrderID, SalesOrderID)) _
            AndAlso (cacheItemFromCache.ConsignmentClientID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ConsignmentClientID, ConsignmentClientID)) _
            AndAlso (cacheItemFromCache.ServiceContractID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ServiceContractID, ServiceContractID)) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterServiceTypeID, FilterServiceTypeID) _
            AndAlso (cacheItemFromCache.HasNoManufactureYear = False OrElse cacheItemFromCache.HasNoManufactureYear = HasNoManufactureYear) _
            AndAlso (cacheItemFromCache.CriticalFailureCategoryID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.CriticalFailureCategoryID, CriticalFailureCategoryID)) _
            AndAlso (cacheItemFromCache.InStockHandlingUnitStockLocationName Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName)) _
            AndAlso (cacheItemFromCache.InStockStockLocationStockLocationID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID)) _
            AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.FilterAssetMatchTypeID, FilterAssetMatchTypeID) _
            AndAlso (cacheItemFromCache.InStockStockLocationName Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationName, InStockStockLocationName)) _
            AndAlso (cacheItemFromCache.InStockStockLocationNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.InStockStockLocationNo, InStockStockLocationNo)) _
            AndAlso (cacheItemFromCache.CompositeOwnerClientID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.CompositeOwnerClientID, CompositeOwnerClientID)) _
            AndAlso (cacheItemFromCache.ReturnReasonID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ReturnReasonID, ReturnReasonID)) _
            AndAlso (cacheItemFromCache.ModelGroupID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.ModelGroupID, ModelGroupID)) _
            AndAlso (cacheItemFromCache.WorkflowTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cacheItemFromCache.WorkflowTypeID, WorkflowTypeID)) _
            Then

                        'cache is still valid

                        defaultCacheItem = cacheItemFromCache
                        ' A complete entry is reused when each of its filters is unset or equal to
                        ' the request's. For example, cached with LocationID Nothing and requested
                        ' with LocationID 5: the cached rows include location 5 and ApplyLinq
                        ' keeps just those. DeliveryFromDate, DeliveryToDate, FilterAssetStatusID,
                        ' FilterServiceTypeID and FilterAssetMatchTypeID must match exactly
                        ' because ApplyLinq is not given them, so cached rows could not be
                        ' narrowed by them. A cached Boolean flag of False means no restriction.
                        GoTo SkipQueryAndApplyLinq1

                    Else

                        'cache is still valid, but cache does not have the params we need
                        'continue

                    End If

                Next

' Reached by a cache hit or when the loop finds nothing. MasterData still Nothing means the blank
' request entry is in use and must be filled.
SkipQueryAndApplyLinq1:

                If defaultCacheItem.MasterData Is Nothing Then

                    'nothing in cache needed so go and get it

                    defaultCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap are looked up for this stored procedure
                    ' on each miss, so changed settings affect only new entries.
                    defaultCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_List)
                    defaultCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_List)
                    defaultCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_List)

                    Dim newConnection As New Framework.Connection

                    Dim aCommand As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim returnTable As New DataTable

                    ' Passed to Finalise in every outcome so success and failure are reported
                    ' under the same ID.
                    Dim logId = Date.Now.Ticks

                    defaultCacheItem.Parameters = defaultCacheItem.SQLParameters

                    Try

                        ' Shown only on a miss, but hidden by the outer Finally on every exit.
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open throws with the connection's error text, which the general
                        ' Exception handler below passes to Finalise.
                        If Not newConnection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                            Throw New Exception(newConnection.ConnectionError)
                        End If

                        aCommand = New SqlCommand With {
            .Connection = newConnection.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = defaultCacheItem.QueryTimeout,
            .CommandText = defaultCacheItem.ProcName
        }
                        ' The parameters are built from the entry's filter values.
                        aCommand.Parameters.AddRange(defaultCacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = aCommand
                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' while Fill loads rows; EndLoadData turns them back on.
                        returnTable.BeginLoadData()

                        adapter.Fill(returnTable)

                        returnTable.EndLoadData()

                        ' For example, with MaxRows 1000 and 1500 rows returned, the entry is
                        ' flagged as truncated and keeps the first 1000 rows in the order the
                        ' procedure returned them. At exactly 1000 rows nothing is flagged.
                        If returnTable.Rows.Count > defaultCacheItem.MaxRows Then

                            defaultCacheItem.IsMaxRows = True

                            returnTable = returnTable.AsEnumerable.Take(defaultCacheItem.MaxRows).CopyToDataTable

                        End If

                        defaultCacheItem.MasterData = returnTable

                        ' Added before Finalise. If the open or Fill throws, this line is never
                        ' reached and the entry is not cached.
                        CacheItemList.Add(defaultCacheItem)

                        defaultCacheItem.Finalise(errMessage, logId, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ' A SqlException goes in its own argument, and other exceptions go in the
                        ' argument before it, so Finalise can tell database errors from the rest.
                        defaultCacheItem.Finalise(errMessage, logId, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        defaultCacheItem.Finalise(errMessage, logId, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs whether or not the fill succeeded, releasing the connection and
                        ' adapter before any return.
                        newConnection?.CloseConn()
                        newConnection.Dispose()
                        adapter.Dispose()

                    End Try

                    ' A failed entry is returned without ApplyLinq, so the caller can check its
                    ' Success flag.
                    If Not defaultCacheItem.Success Then
                        Return defaultCacheItem
                    End If

                End If

                ' Runs for truncated entries from the cache as well as fresh ones, so callers are
                ' told each time a capped result is served.
                If defaultCacheItem.IsMaxRows Then
                    Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(defaultCacheItem)
                End If

                ' Narrows the entry's rows in memory to this request's filters, so a broader
                ' cached result answers a narrower request. The five exact-match filters are not
                ' passed, because the entry's rows already reflect them.
                Return defaultCacheItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, LocationID, ManufactureYear, ManufacturerID, BadgeClientID, LabelClientID, IsInStorage, IsNotInStorage, SalesOrderID, ConsignmentClientID, ServiceContractID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)

            Finally

                ' Runs on every exit: a cache hit, a fresh query, an early failure return or an
                ' exception.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try


        End Function

#End Region


    End Class

End Namespace

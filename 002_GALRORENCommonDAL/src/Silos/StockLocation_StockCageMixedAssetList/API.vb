' Runs a stored procedure that lists stock cage locations with mixed assets, and keeps each result
' table in memory so later calls with compatible arguments skip the database. Get builds a
' candidate cache item from its arguments, purges expired items, then scans the remaining items
' for one whose data covers the request. Only when none does is the procedure executed, its rows
' capped at MaxRows and the item added to CacheItemList. Every successful path ends by handing the
' request's flags and secondary filters to ApplyLinq on the chosen item, and the hide-hourglass
' callback runs on every exit.
Namespace Silos.StockLocation_StockCageMixedAssetList
    Public Class API
        ''' <summary>
        ''' Passed to OpenConn each time a query has to reach the database; a cache hit never uses
        ''' them.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by every Get call on this instance; an item is added only after its table
        ''' was filled without an exception, so failed queries are never reused.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_StockCageMixedAssetList"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached item carries the id, so both a missing id and a
        ''' duplicated id give False; ids are set from Date.Now.Ticks when an item is queried.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' All arguments are optional, so a bare call asks for the unfiltered list with every flag
        ''' False; a query failure is reported through the returned item rather than thrown.
        ''' </summary>
        Public Function [Get](Optional FilterAssetSerialNo As String = Nothing, Optional FilterConsignmentClientID As Int32? = Nothing, Optional FilterDispatchOrderID As Int32? = Nothing, Optional FilterSalesOrderID As Int32? = Nothing, Optional FilterServiceContractID As Int32? = Nothing, Optional HasMixedAsset As Boolean = False, Optional HasMixedAssetModel As Boolean = False, Optional HasMixedAssetStatus As Boolean = False, Optional HasMixedAssetType As Boolean = False, Optional HasMixedConsignmentClient As Boolean = False, Optional HasMixedServiceContract As Boolean = False, Optional LocationID As Int32? = Nothing, Optional StockLocationName As String = Nothing, Optional IsNotInternal As Boolean = False, Optional HandlingUnitStockLocationName As String = Nothing, Optional StocktakeID As Int32? = Nothing, Optional HasMixedFailureCategory As Boolean = False, Optional HasMixedForeignAsset As Boolean = False, Optional StockLocationStockLocationID As Int32? = Nothing, Optional HasMixedOwnerClient As Boolean = False, Optional HasMixedRepatriation As Boolean = False) As CacheItem
            ' Starts as a fresh item holding the request values and no MasterData; if no cached
            ' item matches it stays that way, which is what triggers the database query below.
            Dim foundCacheItem As New CacheItem(FilterAssetSerialNo, FilterConsignmentClientID, FilterDispatchOrderID, FilterSalesOrderID, FilterServiceContractID, HasMixedAsset, HasMixedAssetModel, HasMixedAssetStatus, HasMixedAssetType, HasMixedConsignmentClient, HasMixedServiceContract, LocationID, StockLocationName, IsNotInternal, HandlingUnitStockLocationName, StocktakeID, HasMixedFailureCategory, HasMixedForeignAsset, StockLocationStockLocationID, HasMixedOwnerClient, HasMixedRepatriation)
            ' ProcName is the command text run below, while the same procedure's enum value
            ' selects its timeout, expiry and row cap.
            foundCacheItem.ProcName = "usp_GetStockLocation_StockCageMixedAssetList"
            foundCacheItem.RootName = "StockLocation_StockCageMixedAssetList"
            foundCacheItem.RootDisplayName = "StockLocation_StockCageMixedAssetList"
            Dim errorMessageOverride As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = Date.Now
            Try

                '- delete expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Takes each item once and puts back only unexpired ones; the For bound is
                    ' read once, so the loop runs as many times as there were items at the start.
                    ' A failed TryTake leaves item Nothing, and AndAlso stops before
                    ' ExpiryDateTime is read.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                '- loop through cache items which are ordered latest to earliest
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated table lacks the rows beyond the cap, so narrowing it further
                    ' would silently drop data; every argument must therefore equal the stored
                    ' value for reuse.
                    If item.IsMaxRows Then '- ensure that properties are exactly matched when MaxRows have been exceeded
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterAssetSerialNo, FilterAssetSerialNo) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterConsignmentClientID, FilterConsignmentClientID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterDispatchOrderID, FilterDispatchOrderID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterSalesOrderID, FilterSalesOrderID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterServiceContractID, FilterServiceContractID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedAsset, HasMixedAsset) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedAssetModel, HasMixedAssetModel) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedAssetStatus, HasMixedAssetStatus) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedAssetType, HasMixedAssetType) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedConsignmentClient, HasMixedConsignmentClient) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedServiceContract, HasMixedServiceContract) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotInternal, IsNotInternal) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedFailureCategory, HasMixedFailureCategory) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedForeignAsset, HasMixedForeignAsset) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedOwnerClient, HasMixedOwnerClient) OrElse
                        Not Common.Helpers.GeneralHelpers.ExactMatch(item.HasMixedRepatriation, HasMixedRepatriation) Then
                            Continue For
                        End If
                        foundCacheItem = item
                        Exit For
                    Else
                        ' For a complete table the five Filter values must match, since they shape
                        ' the database query; VB's = treats a Nothing and an empty serial number
                        ' as equal.
                        If item.FilterAssetSerialNo = FilterAssetSerialNo AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterConsignmentClientID, FilterConsignmentClientID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterDispatchOrderID, FilterDispatchOrderID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterSalesOrderID, FilterSalesOrderID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterServiceContractID, FilterServiceContractID) Then

                            ' Each HasMixed check lets a cached item whose flag is False serve any
                            ' request, while a cached True serves only a request that is also
                            ' True. For example, a cached item with HasMixedAsset False serves a
                            ' request with HasMixedAsset True, and that True then reaches
                            ' ApplyLinq.
                            If Not item.HasMixedAsset OrElse item.HasMixedAsset = HasMixedAsset Then
                                If Not item.HasMixedAssetModel OrElse item.HasMixedAssetModel = HasMixedAssetModel Then
                                    If Not item.HasMixedAssetStatus OrElse item.HasMixedAssetStatus = HasMixedAssetStatus Then
                                        If Not item.HasMixedAssetType OrElse item.HasMixedAssetType = HasMixedAssetType Then
                                            If Not item.HasMixedConsignmentClient OrElse item.HasMixedConsignmentClient = HasMixedConsignmentClient Then
                                                If Not item.HasMixedServiceContract OrElse item.HasMixedServiceContract = HasMixedServiceContract Then
                                                    ' Location id and stock location name must match on
                                                    ' both sides, as must StocktakeID further down.
                                                    If Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
                                            item.StockLocationName = StockLocationName Then
                                                        If Not item.IsNotInternal OrElse item.IsNotInternal = IsNotInternal Then
                                                            ' A cached item with no handling unit name serves
                                                            ' any requested name; one with a name needs that
                                                            ' same name.
                                                            If item.HandlingUnitStockLocationName Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then
                                                                If Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                                                                    If Not item.HasMixedFailureCategory OrElse item.HasMixedFailureCategory = HasMixedFailureCategory Then
                                                                        If Not item.HasMixedForeignAsset OrElse item.HasMixedForeignAsset = HasMixedForeignAsset Then
                                                                            ' Same rule for the stock location id: a cached item
                                                                            ' without a value serves any request.
                                                                            If Not item.StockLocationStockLocationID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) Then
                                                                                If Not item.HasMixedOwnerClient OrElse item.HasMixedOwnerClient = HasMixedOwnerClient Then
                                                                                    If Not item.HasMixedRepatriation OrElse item.HasMixedRepatriation = HasMixedRepatriation Then
                                                                                        foundCacheItem = item
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when the scan left the fresh candidate in
                ' place, so this branch queries the database.
                If foundCacheItem.MasterData Is Nothing Then
                    ' This ticks value becomes the id that CacheExists looks up.
                    foundCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row cap are read from data-layer settings on
                    ' every miss rather than stored on the instance.
                    foundCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageMixedAssetList)
                    foundCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageMixedAssetList)
                    foundCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageMixedAssetList)

                    Dim cnDal As New DAL.Framework.Connection
                    Dim cmDal As Microsoft.Data.SqlClient.SqlCommand
                    Dim daDal As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dtDal As New DataTable
                    ' A separate ticks value identifying this request, handed to Finalise on every
                    ' outcome.
                    Dim requestID As Int64 = Date.Now.Ticks
                    foundCacheItem.Parameters = foundCacheItem.SQLParameters
                    Try
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                        ' An open failure is turned into an exception so the general Catch records
                        ' it through Finalise like any other error.
                        If Not cnDal.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cnDal.ConnectionError)
                        End If

                        cmDal = New Microsoft.Data.SqlClient.SqlCommand With
                            {
                            .Connection = cnDal.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = foundCacheItem.QueryTimeout,
                            .CommandText = foundCacheItem.ProcName
                            }
                        cmDal.Parameters.AddRange(foundCacheItem.SQLParameters.ToArray)
                        daDal.SelectCommand = cmDal
                        ' BeginLoadData and EndLoadData suspend notifications, index maintenance
                        ' and constraints while Fill loads the rows.
                        dtDal.BeginLoadData()
                        daDal.Fill(dtDal)
                        dtDal.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, the item is flagged and only the
                        ' first 500 rows are kept, so later reuse needs an exact argument match.
                        ' If MaxRows is zero and rows came back, CopyToDataTable receives no rows
                        ' and throws, ending in the general Catch.
                        If dtDal.Rows.Count > foundCacheItem.MaxRows Then
                            foundCacheItem.IsMaxRows = True
                            dtDal = (From row In dtDal Take foundCacheItem.MaxRows).CopyToDataTable
                        End If

                        foundCacheItem.MasterData = dtDal
                        ' The item is cached with its data before Finalise records the outcome;
                        ' neither Catch adds it.
                        CacheItemList.Add(foundCacheItem)
                        foundCacheItem.Finalise(errorMessageOverride, requestID, Nothing, Nothing, Nothing, False)

                    Catch sqlex As Microsoft.Data.SqlClient.SqlException
                        ' SQL errors and other exceptions go to different argument positions of
                        ' Finalise.
                        foundCacheItem.Finalise(errorMessageOverride, requestID, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        foundCacheItem.Finalise(errorMessageOverride, requestID, Nothing, ex, Nothing, False)
                    Finally
                        If cnDal IsNot Nothing Then
                            cnDal.CloseConn()
                        End If
                        ' Runs after every query attempt, success or not, so the connection and
                        ' adapter are released before any result is returned.
                        cnDal.Dispose()
                        daDal.Dispose()
                    End Try

                    ' A failed query returns the candidate without calling ApplyLinq, so the
                    ' caller can inspect its outcome.
                    If Not foundCacheItem.Success Then Return foundCacheItem
                End If

                ' This also fires when a truncated item is reused from the cache, so the caller is
                ' alerted on each such call, not only the first.
                If foundCacheItem.IsMaxRows Then
                    '- action is required by caller, because further filtering at this point will
                    '  result in incomplete data.  The caller needs to alert the user that only
                    '  the first n rows are returned, so they can add further filters to narrow
                    '  the dataset to what they require.
                    Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(foundCacheItem)
                End If

                'up to this point, the item has been cached, now we can extract just the consumer's 
                'required array from the cache.  Apply linq expression to return just the required
                'array (use master data array when no filter parameters are provided.)
                Return foundCacheItem.ApplyLinq(HasMixedAsset, HasMixedAssetModel, HasMixedAssetStatus, HasMixedAssetType, HasMixedConsignmentClient, HasMixedServiceContract, IsNotInternal, HandlingUnitStockLocationName, HasMixedFailureCategory, HasMixedForeignAsset, StockLocationStockLocationID, HasMixedOwnerClient, HasMixedRepatriation)

            Finally
                ' Runs on every exit, including cache hits and early returns, even though the show
                ' callback is invoked only when a query is made.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace

' Runs a stored procedure that returns the repatriation transfer list of sales-order lines,
' filtered by up to fifteen criteria, and caches the results per instance. Get removes expired
' entries, then searches the cache newest expiry first. Some criteria are loose on an entry that
' was not truncated: such an entry counts as a match when those criteria were empty when it was
' fetched. On a miss it loads the procedure's timeout, expiry and row limit, fills and trims a
' DataTable, and caches it. Every returned success then passes through the item's ApplyLinq with
' the requested values of the loose criteria.
Imports Microsoft.Data.SqlClient
Imports System.Threading
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatriationTransferList

    Public Class API

#Region "Fields"

        ''' <summary>
        ''' These credentials are used to open every connection this instance makes.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds every cached result for this instance and is shared by all Get calls on it.
        ''' Concurrent take and add operations keep it usable from several threads.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_RepatriationTransferList"

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Default Indexer"

        ''' <summary>
        ''' True only when exactly one entry carries this ID. IDs are tick counts taken when each
        ''' entry is created.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Methods - GetData"

        ''' <summary>
        ''' IsNotPendingTransfer is a plain Boolean, so leaving it out passes False rather than an
        ''' empty value. All other criteria may be Nothing and are sent to the procedure as given.
        ''' </summary>
        Public Function [Get](Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional CurrentSalesOrderID As Integer? = Nothing, Optional CurrentServiceContractID As Integer? = Nothing, Optional FilterAssetStatusID As Integer? = Nothing, Optional IsNotPendingTransfer As Boolean = Nothing, Optional LocationID As Integer? = Nothing, Optional ManufacturerID As Integer? = Nothing, Optional OwnerClientID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional HandlingUnitStockLocationName As String = Nothing, Optional CriticalFailureCategoryID As Integer? = Nothing) As CacheItem
            ' create a new item to cache
            Dim item As New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, CurrentSalesOrderID, CurrentServiceContractID, FilterAssetStatusID, IsNotPendingTransfer, LocationID, ManufacturerID, OwnerClientID, SalesOrderID, StockCageStockLocationName, ConsignmentClientID, HandlingUnitStockLocationName, CriticalFailureCategoryID) With {
                .ProcName = "usp_GetSalesOrderLine_RepatriationTransferList",
                .RootName = "SalesOrderLine_RepatriationTransferList",
                .RootDisplayName = "SalesOrderLine_RepatriationTransferList"
            }
            Dim userError As String = Nothing
            ' record last activity for timeout purposes
            APSV.LastActivityDateTime = DateTime.Now
            ' The Finally below hides the hourglass on every exit, cache hits included.
            Try
                ' remove timed out queries
                For i As Integer = 1 To CacheItemList.Count
                    ' Each pass takes the front entry of the default queue and re-adds it at the
                    ' back only if it has not expired. Count passes therefore check each entry
                    ' once. For example, four entries with two expired leave two.
                    Dim cacheItemToRemove As CacheItem = Nothing
                    If CacheItemList.TryTake(cacheItemToRemove) AndAlso cacheItemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cacheItemToRemove)
                Next
                ' check to see if we already cached this data in this session 
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(entry) entry.ExpiryDateTime)
                    ' when the CacheItem has no rows we are only interested in one also with no rows
                    If cachedItem.IsMaxRows Then
                        ' A truncated entry holds only its first MaxRows rows, so it is reused
                        ' only when all fifteen criteria pass ExactMatch against the request.
                        If ExactMatch(cachedItem.AssetModelID, AssetModelID) AndAlso
                        ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) AndAlso
                        ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso
                        ExactMatch(cachedItem.CurrentSalesOrderID, CurrentSalesOrderID) AndAlso
                        ExactMatch(cachedItem.CurrentServiceContractID, CurrentServiceContractID) AndAlso
                        ExactMatch(cachedItem.FilterAssetStatusID, FilterAssetStatusID) AndAlso
                        ExactMatch(cachedItem.IsNotPendingTransfer, IsNotPendingTransfer) AndAlso
                        ExactMatch(cachedItem.LocationID, LocationID) AndAlso
                        ExactMatch(cachedItem.ManufacturerID, ManufacturerID) AndAlso
                        ExactMatch(cachedItem.OwnerClientID, OwnerClientID) AndAlso
                        ExactMatch(cachedItem.SalesOrderID, SalesOrderID) AndAlso
                        ExactMatch(cachedItem.StockCageStockLocationName, StockCageStockLocationName) AndAlso
                        ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso
                        ExactMatch(cachedItem.HandlingUnitStockLocationName, HandlingUnitStockLocationName) AndAlso
                        ExactMatch(cachedItem.CriticalFailureCategoryID, CriticalFailureCategoryID) Then
                            item = cachedItem
                            Exit For
                        End If
                    Else
                        ' For an entry that was not truncated, these criteria pass automatically
                        ' when the entry was fetched without them: AssetModelID, AssetSerialNo,
                        ' CurrentSalesOrderID, CurrentServiceContractID, ManufacturerID,
                        ' HandlingUnitStockLocationName and CriticalFailureCategoryID being
                        ' Nothing, or IsNotPendingTransfer being False. These are exactly the
                        ' values later passed to ApplyLinq. Example: an entry fetched with
                        ' AssetModelID Nothing and everything else equal matches a request for
                        ' AssetModelID 5. StockCageStockLocationName uses the = operator rather
                        ' than ExactMatch.
                        If (cachedItem.AssetModelID Is Nothing OrElse ExactMatch(cachedItem.AssetModelID, AssetModelID)) AndAlso
                        (cachedItem.AssetSerialNo Is Nothing OrElse ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo)) AndAlso
                        ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso
                        (cachedItem.CurrentSalesOrderID Is Nothing OrElse ExactMatch(cachedItem.CurrentSalesOrderID, CurrentSalesOrderID)) AndAlso
                        (cachedItem.CurrentServiceContractID Is Nothing OrElse ExactMatch(cachedItem.CurrentServiceContractID, CurrentServiceContractID)) AndAlso
                        ExactMatch(cachedItem.FilterAssetStatusID, FilterAssetStatusID) AndAlso
                        (cachedItem.IsNotPendingTransfer = False OrElse cachedItem.IsNotPendingTransfer = IsNotPendingTransfer) AndAlso
                        ExactMatch(cachedItem.LocationID, LocationID) AndAlso
                        (cachedItem.ManufacturerID Is Nothing OrElse ExactMatch(cachedItem.ManufacturerID, ManufacturerID)) AndAlso
                        ExactMatch(cachedItem.OwnerClientID, OwnerClientID) AndAlso
                        ExactMatch(cachedItem.SalesOrderID, SalesOrderID) AndAlso
                        cachedItem.StockCageStockLocationName = StockCageStockLocationName AndAlso
                        ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) AndAlso
                        (cachedItem.HandlingUnitStockLocationName Is Nothing OrElse ExactMatch(cachedItem.HandlingUnitStockLocationName, HandlingUnitStockLocationName)) AndAlso
                        (cachedItem.CriticalFailureCategoryID Is Nothing OrElse ExactMatch(cachedItem.CriticalFailureCategoryID, CriticalFailureCategoryID)) Then
                            ' The first match in descending expiry order wins, so the freshest
                            ' suitable entry is reused.
                            item = cachedItem
                            Exit For
                        End If
                    End If
                Next
                ' A reused entry already has MasterData, so only a new entry reaches the database.
                If item.MasterData Is Nothing Then
                    ' This tick value becomes the key the default indexer searches for.
                    item.CacheItemID = DateTime.Now.Ticks
                    ' The three settings are looked up by this procedure's enum member. A
                    ' different procedure would need its own member here.
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatriationTransferList)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatriationTransferList)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatriationTransferList)
                    Dim dbService As New Connection
                    Dim command As SqlCommand
                    Dim adaptor As New SqlDataAdapter
                    Dim resultTable As New DataTable
                    ' The start time in ticks lets Finalise measure the query.
                    Dim queryStarted As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the copy kept on the item
                    ' is not the list given to the command.
                    item.Parameters = item.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not dbService.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Caught by the general Exception handler below, so a failed
                            ' connection is reported through the non-SQL slot of Finalise.
                            Throw New Exception(dbService.ConnectionError)
                        End If
                        ' Set up command object
                        command = New SqlCommand With {
                            .Connection = dbService.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        ' The values sent are those of the new item, including the loose criteria.
                        ' Those criteria are therefore part of the database query as well as the
                        ' later filter.
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        adaptor.SelectCommand = command

                        ' return data
                        resultTable.BeginLoadData()
                        adaptor.Fill(resultTable)
                        resultTable.EndLoadData()
                        ' truncate datatable to maxRowsToReturn
                        Dim rowsCount As Integer = resultTable.Rows.Count
                        ' Example: 600 rows against a MaxRows of 500 sets IsMaxRows and keeps rows
                        ' 1 to 500. That entry can afterwards match only an exactly equal request.
                        If rowsCount > item.MaxRows Then
                            item.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If
                        ' set the underlying master dataset for this cache item
                        item.MasterData = resultTable
                        ' add this item to the cache
                        CacheItemList.Add(item)
                        ' The cache gains the entry only after Fill succeeds, so a query that
                        ' throws is never cached and is run again next time.
                        item.Finalise(userError, queryStarted, , , , False)
                    Catch ex As SqlException
                        ' SQL errors fill a different Finalise argument slot from other
                        ' exceptions.
                        item.Finalise(userError, queryStarted, , , ex, False)
                    Catch ex As Exception
                        item.Finalise(userError, queryStarted, , ex, , False)
                    Finally
                        ' Closing and disposing run on both success and failure.
                        If dbService IsNot Nothing Then dbService.CloseConn()
                        dbService.Dispose()
                        adaptor.Dispose()
                    End Try
                    ' A failed item is returned without the max-rows callback and without
                    ' ApplyLinq.
                    If item.Success = False Then Return item
                End If
                ' This fires for reused truncated entries too, so each hit on one raises the
                ' callback again.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
                ' Apply post retrieval filters 
                Return item.ApplyLinq(AssetModelID, AssetSerialNo, CurrentSalesOrderID, CurrentServiceContractID, IsNotPendingTransfer, ManufacturerID, HandlingUnitStockLocationName, CriticalFailureCategoryID)
            Finally
                ' Runs after ApplyLinq has produced the returned item.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace

' Serves filtered SalesOrderLine_MoreWorkReq rows from an in-memory cache that sits in front of a
' stored procedure. Get first drops expired entries from the shared CacheItemList. It then looks
' for a cached CacheItem whose filters cover the request. On a miss it runs the procedure with the
' request's parameters, caps the rows at MaxRows and stores the result. Either way the chosen item
' is narrowed by ApplyLinq with the request's filters, so a broad cached result can serve narrower
' later calls, and HandleDALIsMaxRows is told whenever the result was cut short.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_MoreWorkReq

    Public Class API

#Region " Private Variables "

        ''' <summary>
        ''' Connection details used only when a cache miss forces a database call in Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance. BlockingCollection lets items be taken and
        ''' re-added concurrently while expired entries are pruned.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_MoreWorkReq"

#End Region

#Region " Indexers "

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID. Because IDs come from
        ''' Date.Now.Ticks at fill time, two items created in the same tick would give a count of 2
        ''' and report False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                             Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " New "

        ''' <summary>
        ''' Only stores the credentials. The cache starts empty and fills on the first Get for each
        ''' new filter set.
        ''' </summary>
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Get "

        ''' <summary>
        ''' Every filter is optional and Nothing means "not filtered". On failure the returned item
        ''' carries the error from Finalise and Success is False, not raised to the caller.
        ''' </summary>
        Public Function [Get](
                            Optional AssetModelID As Integer? = Nothing, _
                            Optional AssetSerialNo As String = Nothing, _
                            Optional AssetTypeID As Integer? = Nothing, _
                            Optional CheckedInDate As Date? = Nothing, _
                            Optional CompositeOwnerClientID As Integer? = Nothing, _
                            Optional ConsignmentClientID As Integer? = Nothing, _
                            Optional FilterAssetMatchTypeID As Integer? = Nothing, _
                            Optional FilterAssetStatusID As Integer? = Nothing, _
                            Optional InStockHandlingUnitStockLocationName As String = Nothing, _
                            Optional InStockStockLocationName As String = Nothing, _
                            Optional InStockStockLocationNo As Integer? = Nothing, _
                            Optional InStockStockLocationStockLocationID As Integer? = Nothing, _
                            Optional LocationID As Integer? = Nothing, _
                            Optional ManufacturerID As Integer? = Nothing, _
                            Optional ReturnReasonID As Integer? = Nothing, _
                            Optional ModelGroupID As Integer? = Nothing, _
                            Optional WorkflowTypeID As Integer? = Nothing, _
                            Optional ServiceContractID As Integer? = Nothing _
                        ) As CacheItem

            '*** Get relevant item from cache and add it
            Dim returnCacheItem = New CacheItem(
                                              AssetModelID, _
                                              AssetSerialNo, _
                                              AssetTypeID, _
                                              CheckedInDate, _
                                              CompositeOwnerClientID, _
                                              ConsignmentClientID, _
                                              FilterAssetMatchTypeID, _
                                              FilterAssetStatusID, _
                                              InStockHandlingUnitStockLocationName, _
                                              InStockStockLocationName, _
                                              InStockStockLocationNo, _
                                              InStockStockLocationStockLocationID, _
                                              LocationID, _
                                              ManufacturerID, _
                                              ReturnReasonID, _
                                              ModelGroupID, _
                                              WorkflowTypeID, _
                                              ServiceContractID)

            ' ProcName is the stored procedure run on a cache miss. The root names go with the
            ' item for its consumers.
            With returnCacheItem
                .ProcName = "usp_GetSalesOrderLine_MoreWorkReq"
                .RootName = "SalesOrderLine_MoreWorkReq"
                .RootDisplayName = "SalesOrderLine_MoreWorkReq"
            End With

            Dim userMessage As String = Nothing

            '*** Housekeep the cache
            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            ' The Finally below hides the hourglass on every exit path, including cache hits,
            ' early failure returns and exceptions.
            Try

                '*** Remove any expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The default backing store of BlockingCollection is a FIFO queue, so taking
                    ' and re-adding Count times visits each original item once. Only items whose
                    ' ExpiryDateTime is still in the future go back in.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                '*** Loop thru cache and get matching data.
                '    If MaxRows = nn then exact match is done on all attributes.
                For Each item In (From n In CacheItemList Order By n.ExpiryDateTime Descending)
                    ' A truncated item holds only the first MaxRows rows of some larger result, so
                    ' local filtering cannot be trusted to be complete. It is reused only when all
                    ' eighteen filters match the request exactly.
                    If item.IsMaxRows Then
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDate, CheckedInDate) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationName, InStockStockLocationName) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationNo, InStockStockLocationNo) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) OrElse _
                                    Not Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                            Continue For
                        End If
                        returnCacheItem = item
                        Exit For
                    Else
                        ' For a complete item, a filter it was fetched without (Nothing) covers
                        ' any requested value, because ApplyLinq narrows the rows afterwards. For
                        ' example, an item cached with LocationID unset is accepted for a request
                        ' with LocationID 3, and ApplyLinq then receives 3. Items are tried
                        ' latest-expiring first.
                        If Not item.AssetModelID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                            If item.AssetSerialNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
                                If Not item.AssetTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                                    ' CheckedInDate, FilterAssetMatchTypeID and
                                    ' FilterAssetStatusID are never passed to ApplyLinq, so they
                                    ' cannot be narrowed locally. They must therefore match on
                                    ' every complete item.
                                    If Common.Helpers.GeneralHelpers.ExactMatch(item.CheckedInDate, CheckedInDate) Then
                                        If Not item.CompositeOwnerClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) Then
                                            If Not item.ConsignmentClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                                                If Common.Helpers.GeneralHelpers.ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) AndAlso
                                                                                        Common.Helpers.GeneralHelpers.ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) Then
                                                    If item.InStockHandlingUnitStockLocationName Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName) Then
                                                        If item.InStockStockLocationName Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationName, InStockStockLocationName) Then
                                                            If Not item.InStockStockLocationNo.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationNo, InStockStockLocationNo) Then
                                                                If Not item.InStockStockLocationStockLocationID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID) Then
                                                                    If Not item.LocationID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                                                                        If Not item.ManufacturerID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ManufacturerID, ManufacturerID) Then
                                                                            If Not item.ReturnReasonID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ReturnReasonID, ReturnReasonID) Then
                                                                                If Not item.ModelGroupID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ModelGroupID, ModelGroupID) Then
                                                                                    If Not item.WorkflowTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) Then
                                                                                        If Not item.ServiceContractID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                                                                                            returnCacheItem = item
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
                    End If
                Next item

                '*** Note: DB Call or further Linq are performed outside of the CacheItemList iteration.

                If returnCacheItem.MasterData Is Nothing Then

                    ' No cached item matched, so the new item is prepared for a database call. The
                    ' ticks-based ID feeds the CacheExists indexer, while timeout, expiry minutes
                    ' and row cap come from per-procedure settings in the data layer.
                    With returnCacheItem
                        .CacheItemID = Date.Now.Ticks
                        .QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MoreWorkReq)
                        .CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MoreWorkReq)
                        .MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_MoreWorkReq)
                    End With

                    Dim dbConn As New DAL.Framework.Connection
                    Dim dbCmdSP As SqlCommand
                    Dim sqlDA As New SqlDataAdapter
                    Dim dbDT As New DataTable

                    ' Captured before the connection opens, so the timing passed to Finalise
                    ' includes connect time as well as the query itself.
                    Dim callStartDateTicks = Date.Now.Ticks

                    returnCacheItem.Parameters = returnCacheItem.SQLParameters

                    Try

                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying ConnectionError. The
                        ' general Catch below then records it through Finalise.
                        If Not dbConn.OpenConn(
                                            _appDbCredentials.Server, _
                                            _appDbCredentials.Database, _
                                            _appDbCredentials.UserName, _
                                            _appDbCredentials.Password) Then
                            Throw New System.Exception(dbConn.ConnectionError)
                        End If

                        dbCmdSP = New SqlCommand With {
                            .Connection = dbConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = returnCacheItem.QueryTimeout,
                            .CommandText = returnCacheItem.ProcName
                        }

                        dbCmdSP.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)
                        sqlDA.SelectCommand = dbCmdSP

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while the adapter fills the table. EndLoadData restores them.
                        dbDT.BeginLoadData()
                        sqlDA.Fill(dbDT)
                        dbDT.EndLoadData()

                        '*** IsMaxRows
                        Dim rowCount = dbDT.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, only the first 500
                        ' rows are kept and IsMaxRows becomes True. That later restricts reuse of
                        ' this entry to exact-match requests.
                        If rowCount > returnCacheItem.MaxRows Then
                            returnCacheItem.IsMaxRows = True
                            dbDT = (From row In dbDT.AsEnumerable() Take returnCacheItem.MaxRows).CopyToDataTable()
                        End If

                        ' MasterData is set before the item joins the cache, so any cached item
                        ' found by the matching loop already has data. A hit therefore skips this
                        ' block.
                        returnCacheItem.MasterData = dbDT

                        CacheItemList.Add(returnCacheItem)

                        ' Finalise receives the start ticks and whichever exception occurred: the
                        ' SqlException slot, the general exception slot, or neither on success.
                        ' Presumably it sets Success from these.
                        returnCacheItem.Finalise(userMessage, New Long?(callStartDateTicks), Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        returnCacheItem.Finalise(userMessage, New Long?(callStartDateTicks), Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        returnCacheItem.Finalise(userMessage, New Long?(callStartDateTicks), Nothing, ex, Nothing, False)
                    Finally
                        ' Runs whether the fill succeeded or failed, so the connection and adapter
                        ' are released before the item is returned.
                        dbConn?.CloseConn()
                        dbConn.Dispose()
                        sqlDA.Dispose()
                    End Try

                    ' On failure the caller gets the error item straight away, with no max-rows
                    ' callback and no ApplyLinq filtering.
                    If Not returnCacheItem.Success Then
                        Return returnCacheItem
                    End If

                End If

                ' Fires for truncated results from a fresh fetch and from a cache hit alike.
                If returnCacheItem.IsMaxRows Then
                    Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(returnCacheItem)
                End If

                ' The cached table stays untouched by this call. ApplyLinq receives the fifteen
                ' filters that complete items may leave open and returns the narrowed result.
                Return returnCacheItem.ApplyLinq(
                                              AssetModelID, _
                                              AssetSerialNo, _
                                              AssetTypeID, _
                                              CompositeOwnerClientID, _
                                              ConsignmentClientID, _
                                              InStockHandlingUnitStockLocationName, _
                                              InStockStockLocationName, _
                                              InStockStockLocationNo, _
                                              InStockStockLocationStockLocationID, _
                                              LocationID, _
                                              ManufacturerID, _
                                              ReturnReasonID, _
                                              ModelGroupID, _
                                              WorkflowTypeID, _
                                              ServiceContractID)

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace

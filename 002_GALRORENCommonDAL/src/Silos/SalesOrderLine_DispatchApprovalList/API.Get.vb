Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_DispatchApprovalList
Imports GALROREN.Common.Enums
Imports GALROREN.Common.EventArguments
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_DispatchApprovalList
    Partial Public Class API


        ''' <summary>
        ''' Returns the request's rows, either narrowed from a cached result or freshly loaded. If
        ''' the load fails, it returns the unfiltered item so the caller can check Success.
        ''' </summary>
        Public Function [Get](Optional ByVal AssetModelID As Nullable(Of Integer) = Nothing,
                            Optional ByVal AssetSerialNo As String = Nothing,
                            Optional ByVal AssetTypeID As Nullable(Of Integer) = Nothing,
                            Optional ByVal ConsignmentClientID As Nullable(Of Integer) = Nothing,
                            Optional ByVal OwnerClientID As Nullable(Of Integer) = Nothing,
                            Optional ByVal SalesOrderID As Nullable(Of Integer) = Nothing,
                            Optional ByVal ManufacturerID As Nullable(Of Integer) = Nothing,
                            Optional ByVal LocationID As Nullable(Of Integer) = Nothing,
                            Optional ByVal FilterAssetMatchTypeID As Nullable(Of Integer) = Nothing,
                            Optional ByVal IsInStorage As Boolean = False,
                            Optional ByVal IsNotInStorage As Boolean = False,
                            Optional ByVal FailureCategoryID As Nullable(Of Integer) = Nothing,
                            Optional ByVal FilterAssetStatusID As Nullable(Of Integer) = Nothing,
                            Optional ByVal DispatchOrderID As Nullable(Of Integer) = Nothing,
                            Optional ByVal HandlingUnitStockLocationName As String = Nothing,
                            Optional ByVal RepatAssetDecisionID As Nullable(Of Integer) = Nothing,
                            Optional ByVal IsRepatriation As Boolean = False,
                            Optional ByVal StockLocationName As String = Nothing,
                            Optional ByVal ReturnReasonID As Nullable(Of Integer) = Nothing,
                            Optional ByVal ModelGroupID As Nullable(Of Integer) = Nothing,
                            Optional ByVal WorkflowTypeID As Nullable(Of Integer) = Nothing,
                            Optional ByVal ServiceContractID As Nullable(Of Integer) = Nothing
                            ) As CacheItem


            Dim retVar As CacheItem
            ' This item carries the request's own criteria. It is only queried and cached if no
            ' cached item below can serve the request.
            Dim hit As CacheItem = New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID, OwnerClientID, SalesOrderID, ManufacturerID, LocationID, FilterAssetMatchTypeID, IsInStorage, IsNotInStorage, FailureCategoryID, FilterAssetStatusID, DispatchOrderID, HandlingUnitStockLocationName, RepatAssetDecisionID, IsRepatriation, StockLocationName, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)

            hit.ProcName = "usp_GetSalesOrderLine_DispatchApprovalList"
            hit.RootName = "SalesOrderLine_DispatchApprovalList"
            hit.RootDisplayName = "SalesOrderLine_DispatchApprovalList"

            Dim currUser As String = Nothing

            ' Activity is stamped on every call, including ones answered entirely from cache.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' PREPARE DATA FOR PROCESSING
                '=========================
                ' Remove any expired Items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Get Most recent Item
                ' PROCESS CACHED DATA
                '=========================
                For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)

                    ' A truncated result is missing rows past MaxRows, so narrowing it could
                    ' silently drop matches. It can only be reused for a request with identical
                    ' parameters.
                    If item.IsMaxRows Then
                        ' If the previous call was the Max Rows then we can't be guaranteed that we have enough data.
                        ' e.g. we might ask for TOP 10 Items but only 5 exist.
                        ' This could actually be 5 because we have only 5 but it still leaves a doubt (someone else may add  
                        ' one more item before we issue this request)
                        ' But if we ask for 10 again we will get > 10 (guaranteed) so we must only ever ask for Max rows once
                        ' after which we expect Max rows back (and actually get more but we will be trapped USING those by the 
                        ' ApplyLINQ proc if appropriate). In this way our data request will always be the first that resulted
                        ' in Max rows (and we may have had to do that more than once) but we will always find that and use that.
                        ' ByVal Run after appearing to be a duplicate of the last run but it wasn't!

                        If ExactMatch(item.AssetModelID, AssetModelID) AndAlso
                            ExactMatch(item.AssetSerialNo, AssetSerialNo) AndAlso
                            ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso
                            ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
                            ExactMatch(item.OwnerClientID, OwnerClientID) AndAlso
                            ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso
                            ExactMatch(item.ManufacturerID, ManufacturerID) AndAlso
                            ExactMatch(item.LocationID, LocationID) AndAlso
                            ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) AndAlso
                            ExactMatch(item.IsInStorage, IsInStorage) AndAlso
                            ExactMatch(item.IsNotInStorage, IsNotInStorage) AndAlso
                            ExactMatch(item.FailureCategoryID, FailureCategoryID) AndAlso
                            ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) AndAlso
                            ExactMatch(item.DispatchOrderID, DispatchOrderID) AndAlso
                            ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) AndAlso
                            ExactMatch(item.RepatAssetDecisionID, RepatAssetDecisionID) AndAlso
                            ExactMatch(item.IsRepatriation, IsRepatriation) AndAlso
                            ExactMatch(item.StockLocationName, StockLocationName) AndAlso
                            ExactMatch(item.ReturnReasonID, ReturnReasonID) AndAlso
                            ExactMatch(item.ModelGroupID, ModelGroupID) AndAlso
                            ExactMatch(item.WorkflowTypeID, WorkflowTypeID) AndAlso
                            ExactMatch(item.ServiceContractID, ServiceContractID) Then
                            ' All ok so far AND Filter criteria not yet applied but ByVal Run before with exactly the same
                            ' Params so we can re-use the result of that one.

                            hit = item
                            ' Items are scanned latest expiry first, so the first match found
                            ' wins.
                            Exit For
                        End If
                    Else

                        ' Now we know that either we've never had to apply the max rows criteria
                        ' or we have BUT the current request is different to when we had that exception. 
                        ' So here we can make use of previous Run but we must filter any criteria ourselves
                        ' (some may not have been applied in a previous max rows run).
                        If item.AssetModelID Is Nothing OrElse ExactMatch(item.AssetModelID, AssetModelID) Then
                            If item.AssetSerialNo Is Nothing OrElse ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
                                If item.AssetTypeID Is Nothing OrElse ExactMatch(item.AssetTypeID, AssetTypeID) Then
                                    If item.ConsignmentClientID Is Nothing OrElse ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                                        If item.OwnerClientID Is Nothing OrElse ExactMatch(item.OwnerClientID, OwnerClientID) Then
                                            If item.SalesOrderID Is Nothing OrElse ExactMatch(item.SalesOrderID, SalesOrderID) Then
                                                If item.ManufacturerID Is Nothing OrElse ExactMatch(item.ManufacturerID, ManufacturerID) Then
                                                    If item.LocationID Is Nothing OrElse ExactMatch(item.LocationID, LocationID) Then
                                                        ' FilterAssetMatchTypeID, FilterAssetStatusID,
                                                        ' DispatchOrderID and IsRepatriation are not passed
                                                        ' to ApplyLinq. The cached rows must therefore
                                                        ' already have been fetched with exactly the
                                                        ' requested values.
                                                        If ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) Then
                                                            ' A cached False means the storage filter was not
                                                            ' applied, so any request fits. A cached True only
                                                            ' serves a request that also asks for True.
                                                            If item.IsInStorage = False OrElse item.IsInStorage = IsInStorage Then
                                                                If item.IsNotInStorage = False OrElse item.IsNotInStorage = IsNotInStorage Then
                                                                    If item.FailureCategoryID Is Nothing OrElse ExactMatch(item.FailureCategoryID, FailureCategoryID) Then
                                                                        If ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) Then
                                                                            If ExactMatch(item.DispatchOrderID, DispatchOrderID) Then
                                                                                If item.HandlingUnitStockLocationName Is Nothing OrElse ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then
                                                                                    If item.RepatAssetDecisionID Is Nothing OrElse ExactMatch(item.RepatAssetDecisionID, RepatAssetDecisionID) Then
                                                                                        If item.IsRepatriation = IsRepatriation Then
                                                                                            If item.StockLocationName Is Nothing OrElse ExactMatch(item.StockLocationName, StockLocationName) Then
                                                                                                If item.ReturnReasonID Is Nothing OrElse ExactMatch(item.ReturnReasonID, ReturnReasonID) Then
                                                                                                    If item.ModelGroupID Is Nothing OrElse ExactMatch(item.ModelGroupID, ModelGroupID) Then
                                                                                                        If item.WorkflowTypeID Is Nothing OrElse ExactMatch(item.WorkflowTypeID, WorkflowTypeID) Then
                                                                                                            If item.ServiceContractID Is Nothing OrElse ExactMatch(item.ServiceContractID, ServiceContractID) Then
                                                                                                                hit = item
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
                                    End If
                                End If
                            End If
                        End If
                    End If

                Next


                ' GET DATA IF NOT IN CACHE
                '=========================
                If hit.MasterData Is Nothing Then

                    ' Settings are read only on a cache miss. A reused item keeps the timeout,
                    ' expiry and row limit from when it was loaded.
                    hit.CacheItemID = Date.Now.Ticks
                    hit.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchApprovalList)
                    hit.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchApprovalList)
                    hit.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_DispatchApprovalList)

                    Dim conn As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdaptor As New SqlDataAdapter
                    Dim sqlDataTable As New DataTable


                    Dim logEntryDateTimeTicks As Long = Date.Now.Ticks

                    hit.Parameters = hit.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' The throw is caught below, so a connection failure is recorded through
                        ' Finalise and returned rather than raised.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        sqlCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = hit.QueryTimeout,
                            .CommandText = hit.ProcName
                        }

                        sqlCmd.Parameters.AddRange(hit.SQLParameters.ToArray)
                        sqlAdaptor.SelectCommand = sqlCmd

                        sqlDataTable.BeginLoadData()
                        sqlAdaptor.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        ' Even though (CacheExpiryMins = 0) - It is legitimate to have NOT exceeded the MaxRows but the timeframe was too short to return them all
                        '   IF DO NOT DO This check hre - YOU CAN - but the structure of the code to maintain the cache may be a problem and get more complex so be careful
                        '       If you want to push something into the APPLY LINQ Process because the maxrows check will set HIT.IsMaxRows = True here
                        '       This will then short circuit the cache filtering logic for non CacheExpiryMins = 0 searching
                        If sqlDataTable.Rows.Count > hit.MaxRows Then

                            hit.IsMaxRows = True
                            sqlDataTable = sqlDataTable.AsEnumerable().Take(hit.MaxRows).CopyToDataTable

                        End If

                        ' add the results to the cache
                        hit.MasterData = sqlDataTable
                        ' The item is added only after a successful fill, so a failed query leaves
                        ' nothing cached and the next call queries again.
                        CacheItemList.Add(hit)

                        hit.Finalise(currUser, logEntryDateTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        hit.Finalise(currUser, logEntryDateTimeTicks, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception
                        hit.Finalise(currUser, logEntryDateTimeTicks, Nothing, ex, Nothing, False)

                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If

                        conn.Dispose()
                        sqlAdaptor.Dispose()

                    End Try

                    ' On failure the item is returned before ApplyLinq runs. It is never cached,
                    ' and the Finally block still hides the hourglass.
                    If Not hit.Success Then
                        Return hit
                    End If


                End If

                ' This is raised for a reused truncated item as well as a freshly truncated one,
                ' so the caller hears about the limit on every such call.
                If hit.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(hit)
                End If

                ' APPLY OTHER CRITERIA
                '=========================
                retVar = hit.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID, OwnerClientID, SalesOrderID, ManufacturerID, LocationID, IsInStorage, IsNotInStorage, FailureCategoryID, HandlingUnitStockLocationName, RepatAssetDecisionID, StockLocationName, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)


            Finally
                ' This runs on every path, including cache hits where the hourglass was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

            Return retVar

        End Function

    End Class
End Namespace

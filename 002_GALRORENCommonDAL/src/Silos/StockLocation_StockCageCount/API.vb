' Serves stock-cage counts per stock location from the stored procedure
' usp_GetStockLocation_StockCageCount, keeping results in an in-memory cache held by each API
' instance. Get first drops expired CacheItem entries, then looks for an entry whose thirteen
' filter values match the call, and returns such a hit as it is. On a miss it reads the timeout,
' expiry and row-limit settings for the procedure, fills a DataTable, trims it to the row limit
' and adds the item to the cache. The APSV hourglass and truncation hooks are called around this
' work, and the CacheExists default property checks IDs against the same list.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.StockLocation_StockCageCount
Public Class API
    ''' <summary>
    ''' Used only on a cache miss, to open the connection for the stored procedure.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by every Get call on this instance; items are added only after a successful fill and
    ''' removed only by the expiry sweep at the start of Get.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockCageCount"


    ''' <summary>
    ''' Omitted Integer? filters arrive as Nothing, but the three Boolean filters have no null
    ''' state, so omitting one is the same as passing False and it is matched as False.
    ''' </summary>
    Public Function [Get](Optional ByVal LocationID As Integer? = Nothing, Optional ByVal StockCageServiceContractID As Integer? = Nothing, Optional ByVal IsStockCageForeignAsset As Boolean = Nothing, Optional ByVal ConsignmentClientID As Integer? = Nothing, Optional ByVal IsInternal As Boolean = Nothing, Optional ByVal StockCageAssetModelID As Integer? = Nothing, Optional ByVal StockCageAssetStatusID As Integer? = Nothing, Optional ByVal StockCageFailureCategoryID As Integer? = Nothing, Optional ByVal StockCageModelGroupID As Integer? = Nothing, Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal IsStockCageRepatriation As Boolean = Nothing, Optional ByVal StockCageOwnerClientID As Integer? = Nothing, Optional ByVal StockCageReturnReasonID As Integer? = Nothing) As CacheItem
        Dim cacheQueryObj As New CacheItem(LocationID:=LocationID, StockCageServiceContractID:=StockCageServiceContractID, IsStockCageForeignAsset:=IsStockCageForeignAsset, ConsignmentClientID:=ConsignmentClientID, IsInternal:=IsInternal, StockCageAssetModelID:=StockCageAssetModelID, StockCageAssetStatusID:=StockCageAssetStatusID, StockCageFailureCategoryID:=StockCageFailureCategoryID, StockCageModelGroupID:=StockCageModelGroupID, AssetTypeID:=AssetTypeID, IsStockCageRepatriation:=IsStockCageRepatriation, StockCageOwnerClientID:=StockCageOwnerClientID, StockCageReturnReasonID:=StockCageReturnReasonID)
        cacheQueryObj.ProcName = "usp_GetStockLocation_StockCageCount"
        cacheQueryObj.RootName = "StockLocation_StockCageCount"
        cacheQueryObj.RootDisplayName = "StockLocation_StockCageCount"
        Dim errorMessage As String = Nothing

        ' Recorded on every call, including cache hits.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            ' The upper bound is read once, so each item present at the start is taken once; with
            ' three items of which one has expired, three takes leave two re-added and the expired
            ' one dropped. The collection's default queue order puts re-added items behind the
            ' ones not yet visited.
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim retItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(retItem) AndAlso retItem.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(retItem)
            Next
            ' Items with the latest expiry are checked first, so the most recently cached match
            ' wins.
            For Each existingItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Truncated and complete entries are matched on the same thirteen filters; the
                ' truncated branch uses ExactMatch for the Booleans too, while the other compares
                ' them with =.
                If existingItem.IsMaxRows Then

                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.LocationID, LocationID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageServiceContractID, StockCageServiceContractID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.IsStockCageForeignAsset, IsStockCageForeignAsset) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ConsignmentClientID, ConsignmentClientID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.IsInternal, IsInternal) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageAssetModelID, StockCageAssetModelID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageAssetStatusID, StockCageAssetStatusID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageFailureCategoryID, StockCageFailureCategoryID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageModelGroupID, StockCageModelGroupID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.AssetTypeID, AssetTypeID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.IsStockCageRepatriation, IsStockCageRepatriation) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageOwnerClientID, StockCageOwnerClientID) Then
                        Continue For
                    End If
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageReturnReasonID, StockCageReturnReasonID) Then
                        Continue For
                    End If
                    ' Replaces the fresh query object, so the cached item is what the caller
                    ' receives.
                    cacheQueryObj = existingItem
                    Exit For
                Else
                    If (GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.LocationID, LocationID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageServiceContractID, StockCageServiceContractID) AndAlso existingItem.IsStockCageForeignAsset = IsStockCageForeignAsset AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.ConsignmentClientID, ConsignmentClientID) AndAlso existingItem.IsInternal = IsInternal AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageAssetModelID, StockCageAssetModelID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageAssetStatusID, StockCageAssetStatusID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageFailureCategoryID, StockCageFailureCategoryID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageModelGroupID, StockCageModelGroupID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.AssetTypeID, AssetTypeID) AndAlso existingItem.IsStockCageRepatriation = IsStockCageRepatriation AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageOwnerClientID, StockCageOwnerClientID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(existingItem.StockCageReturnReasonID, StockCageReturnReasonID)) Then
                        cacheQueryObj = existingItem
                        Exit For
                    End If
                End If
            Next

            ' Only a miss reaches here, since every cached item had MasterData set before it was
            ' added.
            If cacheQueryObj.MasterData Is Nothing Then
                ' The tick count becomes the ID that CacheExists looks up.
                cacheQueryObj.CacheItemID = Date.Now.Ticks
                cacheQueryObj.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageCount)
                cacheQueryObj.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageCount)
                cacheQueryObj.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageCount)
                Dim dbConnection As New GALROREN.Common.DAL.Framework.Connection
                Dim SQLcmd As Microsoft.Data.SqlClient.SqlCommand
                Dim adapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim returnData As New DataTable
                Dim execStartTicks As Long = Date.Now.Ticks

                cacheQueryObj.Parameters = cacheQueryObj.SQLParameters
                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so the general Catch below records
                    ' it through Finalise.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    SQLcmd = New Microsoft.Data.SqlClient.SqlCommand
                    SQLcmd.Connection = dbConnection.Conn
                    SQLcmd.CommandType = CommandType.StoredProcedure
                    SQLcmd.CommandTimeout = cacheQueryObj.QueryTimeout
                    SQLcmd.CommandText = cacheQueryObj.ProcName
                    SQLcmd.Parameters.AddRange(cacheQueryObj.SQLParameters.ToArray)
                    adapter.SelectCommand = SQLcmd
                    returnData.BeginLoadData()
                    adapter.Fill(returnData)
                    returnData.EndLoadData()

                    ' A result longer than MaxRows is trimmed: with MaxRows 500, 501 rows keep the
                    ' first 500 and set IsMaxRows, while exactly 500 rows are kept whole and the
                    ' flag is not set.
                    Dim IsMaxMows? As Boolean = returnData.Rows.Count > cacheQueryObj.MaxRows
                    If IsMaxMows = True Then
                        cacheQueryObj.IsMaxRows = True
                        returnData = returnData.AsEnumerable().Take(cacheQueryObj.MaxRows).CopyToDataTable()
                    End If
                    cacheQueryObj.MasterData = returnData
                    ' Added before Finalise, so an exception during the open or fill skips this
                    ' line and nothing is cached for those filters; the next identical call
                    ' queries again.
                    Me.CacheItemList.Add(cacheQueryObj)
                    cacheQueryObj.Finalise(errorMessage:=errorMessage, startTimer:=execStartTicks)
                Catch ex As Microsoft.Data.SqlClient.SqlException
                    cacheQueryObj.Finalise(errorMessage:=errorMessage, startTimer:=execStartTicks, SQLException:=ex)
                Catch ex As Exception
                    cacheQueryObj.Finalise(errorMessage:=errorMessage, startTimer:=execStartTicks, Exception:=ex)
                Finally
                    ' Runs whether the fill succeeded or threw, closing the connection and
                    ' disposing the adapter.
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed item goes back without data, and HandleDALIsMaxRows is not called for
                ' it.
                If cacheQueryObj.Success = False Then
                    Return cacheQueryObj
                End If
            End If

            ' Fires for truncated cache hits as well as fresh truncated results.
            If cacheQueryObj.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheQueryObj)
            End If
            Return cacheQueryObj
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Default property, so the API can be indexed by ID; true only when exactly one cached item
    ''' carries the given ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In Me.CacheItemList
                    Where item.CacheItemID = id).Count() = 1
        End Get
    End Property
End Class
End Namespace

' Serves stock cage list data from an in-memory cache shared by calls on one API instance, and
' runs usp_GetStockLocation_StockCageList only when no cached entry can answer the request. Get
' first purges expired entries, then searches the rest. A capped (IsMaxRows) entry must match all
' 23 filters exactly. A complete entry may also answer a request it is broader than, because a
' filter left unset on the entry covers any requested value. On a miss Get fills a DataTable, caps
' it at MaxRows and adds it to CacheItemList; the entry, fresh or cached, is then passed to
' ApplyLinq with sixteen filters, and that result is returned.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_StockCageList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Get adds entries only after a successful fill and removes them only in its expiry purge, so
    ''' every entry a search finds has MasterData set.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockCageList"

    ''' <summary>
    ''' True only when exactly one entry has this CacheItemID. IDs come from DateTime.Now.Ticks, so
    ''' two entries made in the same tick give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Boolean filters default to False and the others to Nothing. For the sixteen filters passed
    ''' to ApplyLinq, those defaults on a complete cached entry mean "unset", which lets that entry
    ''' serve requests that do set the filter.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = False, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal StockLocationName As String = Nothing, Optional ByVal StockCageAssetModelID As Integer? = Nothing, Optional ByVal StockCageAssetStatusID As Integer? = Nothing, Optional ByVal StockCageServiceContractID As Integer? = Nothing, Optional ByVal AddedDate As Date? = Nothing, Optional ByVal StockCageFailureCategoryID As Integer? = Nothing, Optional ByVal StockCageModelGroupID As Integer? = Nothing, Optional ByVal ConsignmentClientID As Integer? = Nothing, Optional ByVal HandlingUnitStockLocationName As String = Nothing, Optional ByVal StockLocationStockLocationID As Integer? = Nothing, Optional ByVal FilterStockLocationStatusID As Integer? = Nothing, Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal LastAssetAuditStocktakeDateFrom As Date? = Nothing, Optional ByVal LastAssetAuditStocktakeDateTo As Date? = Nothing, Optional ByVal LastNonAssetAuditStocktakeDateFrom As Date? = Nothing, Optional ByVal LastNonAssetAuditStocktakeDateTo As Date? = Nothing, Optional ByVal StockCageOwnerClientID As Integer? = Nothing, Optional ByVal StockCageReturnReasonID As Integer? = Nothing, Optional ByVal IsInternal As Boolean = False, Optional ByVal IsStockCageForeignAsset As Boolean = False, Optional ByVal IsStockCageRepatriation As Boolean = False) As CacheItem

        ' Built with every filter so it can be stored and compared later. It is replaced by the
        ' cached instance on a hit.
        Dim CacheItem As New CacheItem(IsActive, LocationID, StockLocationName, StockCageAssetModelID, StockCageAssetStatusID, StockCageServiceContractID, AddedDate, StockCageFailureCategoryID, StockCageModelGroupID, ConsignmentClientID, HandlingUnitStockLocationName, StockLocationStockLocationID, FilterStockLocationStatusID, AssetTypeID, LastAssetAuditStocktakeDateFrom, LastAssetAuditStocktakeDateTo, LastNonAssetAuditStocktakeDateFrom, LastNonAssetAuditStocktakeDateTo, StockCageOwnerClientID, StockCageReturnReasonID, IsInternal, IsStockCageForeignAsset, IsStockCageRepatriation) With {
            .ProcName = "usp_GetStockLocation_StockCageList",
            .RootName = "StockLocation_StockCageList",
            .RootDisplayName = "StockLocation_StockCageList"
        }

        ' No web-user lookup happens here, so Finalise always receives Nothing as the user name.
        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try
            'remove all items whom have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop bound is read once and the default backing queue is FIFO, so each entry
                ' present at the start is taken once and live ones go to the back. Example: four
                ' entries with two expired leave two. A failed TryTake leaves item Nothing, and
                ' AndAlso skips the expiry test.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Candidates are tried from the latest ExpiryDateTime down, and the first acceptable
            ' one wins.
            For Each item As CacheItem In (From cachedItem As CacheItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    ' A capped entry holds only part of its rows, so it is reused only when all 23
                    ' filters pass ExactMatch. Otherwise Continue For skips it, and it never
                    ' reaches the broader test below.
                    If Not ExactMatch(item.IsActive, IsActive) OrElse Not ExactMatch(item.LocationID, LocationID) OrElse Not ExactMatch(item.StockLocationName, StockLocationName) OrElse Not ExactMatch(item.StockCageAssetModelID, StockCageAssetModelID) OrElse Not ExactMatch(item.StockCageAssetStatusID, StockCageAssetStatusID) OrElse Not ExactMatch(item.StockCageServiceContractID, StockCageServiceContractID) OrElse Not ExactMatch(item.AddedDate, AddedDate) OrElse Not ExactMatch(item.StockCageFailureCategoryID, StockCageFailureCategoryID) OrElse Not ExactMatch(item.StockCageModelGroupID, StockCageModelGroupID) OrElse Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse Not ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) OrElse Not ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) OrElse Not ExactMatch(item.FilterStockLocationStatusID, FilterStockLocationStatusID) OrElse Not ExactMatch(item.AssetTypeID, AssetTypeID) OrElse Not ExactMatch(item.LastAssetAuditStocktakeDateFrom, LastAssetAuditStocktakeDateFrom) OrElse Not ExactMatch(item.LastAssetAuditStocktakeDateTo, LastAssetAuditStocktakeDateTo) OrElse Not ExactMatch(item.LastNonAssetAuditStocktakeDateFrom, LastNonAssetAuditStocktakeDateFrom) OrElse Not ExactMatch(item.LastNonAssetAuditStocktakeDateTo, LastNonAssetAuditStocktakeDateTo) OrElse Not ExactMatch(item.StockCageOwnerClientID, StockCageOwnerClientID) OrElse Not ExactMatch(item.StockCageReturnReasonID, StockCageReturnReasonID) OrElse Not ExactMatch(item.IsInternal, IsInternal) OrElse Not ExactMatch(item.IsStockCageForeignAsset, IsStockCageForeignAsset) OrElse Not ExactMatch(item.IsStockCageRepatriation, IsStockCageRepatriation) Then Continue For
                    CacheItem = item
                    Exit For
                End If

                ' From here a complete entry is tested. For each boolean, an entry made with False
                ' accepts any request, while one made with True accepts only True. Example: an
                ' entry with IsActive False and no LocationID can answer IsActive True with
                ' LocationID 7, provided the remaining tests pass.
                If Not item.IsActive OrElse item.IsActive = IsActive Then
                    ' Same pattern for each nullable filter: an entry without a value covers any
                    ' requested value, and one with a value qualifies only if ExactMatch accepts
                    ' the pair.
                    If Not item.LocationID.HasValue OrElse ExactMatch(item.LocationID, LocationID) Then
                        ' StockLocationName is not passed to ApplyLinq, so it must be equal. VB's
                        ' = treats Nothing and an empty string as equal, so either one serves the
                        ' other.
                        If (item.StockLocationName = StockLocationName) Then
                            If Not item.StockCageAssetModelID.HasValue OrElse ExactMatch(item.StockCageAssetModelID, StockCageAssetModelID) Then
                                If Not item.StockCageAssetStatusID.HasValue OrElse ExactMatch(item.StockCageAssetStatusID, StockCageAssetStatusID) Then
                                    If Not item.StockCageServiceContractID.HasValue OrElse ExactMatch(item.StockCageServiceContractID, StockCageServiceContractID) Then
                                        ' AddedDate has no unset case, like
                                        ' FilterStockLocationStatusID and the four stocktake
                                        ' dates, and none of them is passed to ApplyLinq. The
                                        ' sixteen filters that may be unset on the entry are
                                        ' exactly the ones ApplyLinq receives.
                                        If ExactMatch(item.AddedDate, AddedDate) Then
                                            If Not item.StockCageFailureCategoryID.HasValue OrElse ExactMatch(item.StockCageFailureCategoryID, StockCageFailureCategoryID) Then
                                                If Not item.StockCageModelGroupID.HasValue OrElse ExactMatch(item.StockCageModelGroupID, StockCageModelGroupID) Then
                                                    If Not item.ConsignmentClientID.HasValue OrElse ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                                                        ' Only Nothing counts as unset here. An entry made
                                                        ' with an empty string goes through ExactMatch.
                                                        If item.HandlingUnitStockLocationName Is Nothing OrElse ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then
                                                            If Not item.StockLocationStockLocationID.HasValue OrElse ExactMatch(item.StockLocationStockLocationID, StockLocationStockLocationID) Then
                                                                ' No unset case: Nothing on either side is still
                                                                ' compared through ExactMatch.
                                                                If ExactMatch(item.FilterStockLocationStatusID, FilterStockLocationStatusID) Then
                                                                    If Not item.AssetTypeID.HasValue OrElse ExactMatch(item.AssetTypeID, AssetTypeID) Then
                                                                        ' All four stocktake bounds must match together, so
                                                                        ' a request that shifts any one of them fetches
                                                                        ' anew.
                                                                        If ExactMatch(item.LastAssetAuditStocktakeDateFrom, LastAssetAuditStocktakeDateFrom) AndAlso ExactMatch(item.LastAssetAuditStocktakeDateTo, LastAssetAuditStocktakeDateTo) AndAlso ExactMatch(item.LastNonAssetAuditStocktakeDateFrom, LastNonAssetAuditStocktakeDateFrom) AndAlso ExactMatch(item.LastNonAssetAuditStocktakeDateTo, LastNonAssetAuditStocktakeDateTo) Then
                                                                            If Not item.StockCageOwnerClientID.HasValue OrElse ExactMatch(item.StockCageOwnerClientID, StockCageOwnerClientID) Then
                                                                                If Not item.StockCageReturnReasonID.HasValue OrElse ExactMatch(item.StockCageReturnReasonID, StockCageReturnReasonID) Then
                                                                                    ' Same rule as IsActive, applied to the three
                                                                                    ' remaining flags.
                                                                                    If Not item.IsInternal OrElse item.IsInternal = IsInternal Then
                                                                                        If Not item.IsStockCageForeignAsset OrElse item.IsStockCageForeignAsset = IsStockCageForeignAsset Then
                                                                                            If Not item.IsStockCageRepatriation OrElse item.IsStockCageRepatriation = IsStockCageRepatriation Then
                                                                                                ' The variable now points at the instance stored in
                                                                                                ' CacheItemList, so the later steps and the caller
                                                                                                ' work on the shared cached object.
                                                                                                CacheItem = item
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
            Next

            ' Reached only when no entry qualified, because a fresh request item has no
            ' MasterData.
            If CacheItem.MasterData Is Nothing Then 'occurs if the CacheItem could not be found in the for loop
                'get the cache item go get the data from the database.

                CacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap come from the data layer, keyed by this
                ' stored procedure. The Ticks-based ID set above is what CacheExists looks up.
                CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageList)
                CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageList)
                CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageList)

                Dim Connection As New Connection 'open a new connection
                Dim SQLCommand As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim StartDateTime As Long = Date.Now.Ticks

                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    If APSV.ShowDALHourGlass IsNot Nothing Then
                        APSV.ShowDALHourGlass.Invoke()
                    End If

                    ' A failed open becomes a plain Exception, which the general Catch records
                    ' rather than the SqlException one.
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                    SQLCommand = New SqlCommand With {
                        .Connection = Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CacheItem.QueryTimeout,
                        .CommandText = CacheItem.ProcName
                    }
                    SQLCommand.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = SQLCommand

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim NumRows As Integer = dt.Rows.Count

                    ' Example: MaxRows 1000 with 1200 rows returned keeps the first 1000 and sets
                    ' IsMaxRows, which restricts later reuse of this entry to exact matches on all
                    ' filters. Exactly 1000 rows stays uncapped.
                    If NumRows > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        dt = (From result In dt.AsEnumerable Take CacheItem.MaxRows).CopyToDataTable
                    End If

                    CacheItem.MasterData = dt 'assign the data table to the cache item

                    ' Only this success path adds to the cache, so failed queries leave nothing
                    ' behind.
                    CacheItemList.Add(CacheItem) 'add the cache item to the collection

                    CacheItem.Finalise(compositeUserName, StartDateTime)

                Catch pEx As SqlException
                    ' SqlException must come before the general Catch, since VB uses the first
                    ' matching Catch. The two kinds reach Finalise in different argument
                    ' positions.
                    CacheItem.Finalise(compositeUserName, StartDateTime, , , pEx)

                Catch pEx As Exception
                    CacheItem.Finalise(compositeUserName, StartDateTime, , pEx)

                Finally

                    If Connection Is Nothing = False Then Connection.CloseConn()
                    Connection.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed fetch returns the item here without calling HandleDALIsMaxRows or
                ' ApplyLinq.
                If Not CacheItem.Success Then Return CacheItem

            End If

            ' Raised for any capped result, fresh or cached. Afterwards the entry's ApplyLinq
            ' receives the sixteen coverable filters, and its result is what Get returns.
            If Common.Helpers.APSV.HandleDALIsMaxRows IsNot Nothing AndAlso CacheItem.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows.Invoke(CacheItem)

            'not cache expired, or if cache expired it failed to get an updated version.


            Return CacheItem.ApplyLinq(IsActive, LocationID, StockCageAssetModelID, StockCageAssetStatusID, StockCageServiceContractID, StockCageFailureCategoryID, StockCageModelGroupID, ConsignmentClientID, HandlingUnitStockLocationName, StockLocationStockLocationID, AssetTypeID, StockCageOwnerClientID, StockCageReturnReasonID, IsInternal, IsStockCageForeignAsset, IsStockCageRepatriation)

        Finally

            ' Runs on every exit from Get, including the failure return above.
            If Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
                Common.Helpers.APSV.HideDALHourGlass.Invoke()
            End If

        End Try
    End Function

End Class

Public Class CacheExpiry

End Class
End Namespace

' Caches results of the usp_GetAsset_Export stored procedure in memory and answers asset-export
' queries from that cache when a stored result covers the requested filters. Get first drops
' expired entries, then looks for an entry whose filters are the same as or broader than the
' request. On a miss it runs the procedure over a Connection opened with the constructor's
' credentials, trims the rows to the configured maximum and stores the result. Either way the
' chosen CacheItem is narrowed by ApplyLinq before being returned. CacheItemList is shared by
' every call on one instance, and APSV callbacks show and hide a busy indicator and report
' truncated results.
Option Strict On
Option Explicit On
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Asset_Export

    Public Class API
        ''' <summary>
        ''' Set once by the constructor and read on every cache miss to open the database
        ''' connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Thread-safe store of cached results; Get removes entries through its expiry sweep and
        ''' adds one after each successful database query.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Asset_Export"

        ''' <summary>
        ''' True only when exactly one cached entry has the given ID, so both no match and duplicate
        ''' IDs give False; Get assigns IDs from DateTime.Now.Ticks.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Each argument is an optional filter where Nothing, or False for the Boolean flags, means
        ''' no restriction. The returned CacheItem carries the outcome: on failure it comes back as
        ''' finalised, without the ApplyLinq narrowing.
        ''' </summary>
        Public Function [Get](Optional ByVal DeliveryFromDate As DateTime? = Nothing, Optional ByVal DeliveryToDate As DateTime? = Nothing, Optional ByVal AssetModelID As Integer? = Nothing, Optional ByVal AssetSerialNo As String = Nothing, Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal BadgeClientID As Integer? = Nothing, Optional ByVal ConsignmentClientID As Integer? = Nothing, Optional ByVal FilterAssetStatusID As Integer? = Nothing, Optional ByVal FilterServiceTypeID As Integer? = Nothing, Optional ByVal IsInStorage As Boolean = Nothing, Optional ByVal IsNotInStorage As Boolean = Nothing, Optional ByVal LabelClientID As Integer? = Nothing, Optional ByVal ManufacturerID As Integer? = Nothing, Optional ByVal ManufactureYear As Integer? = Nothing, Optional ByVal SalesOrderID As Integer? = Nothing, Optional ByVal ServiceContractID As Integer? = Nothing, Optional ByVal HasNoManufactureYear As Boolean = Nothing, Optional ByVal CriticalFailureCategoryID As Integer? = Nothing, Optional ByVal InStockHandlingUnitStockLocationName As String = Nothing, Optional ByVal InStockStockLocationStockLocationID As Integer? = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal FilterAssetMatchTypeID As Integer? = Nothing, Optional ByVal InStockStockLocationName As String = Nothing, Optional ByVal InStockStockLocationNo As Integer? = Nothing, Optional ByVal CompositeOwnerClientID As Integer? = Nothing, Optional ByVal ReturnReasonID As Integer? = Nothing, Optional ByVal ModelGroupID As Integer? = Nothing, Optional ByVal WorkflowTypeID As Integer? = Nothing) As CacheItem
            ' Params starts as the request itself and is swapped for a cached entry on a hit; a
            ' MasterData of Nothing further down marks a miss.
            Dim Params As New CacheItem(DeliveryFromDate, DeliveryToDate, AssetModelID, AssetSerialNo, AssetTypeID, BadgeClientID, ConsignmentClientID, FilterAssetStatusID, FilterServiceTypeID, IsInStorage, IsNotInStorage, LabelClientID, ManufacturerID, ManufactureYear, SalesOrderID, ServiceContractID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, LocationID, FilterAssetMatchTypeID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)
            Params.ProcName = "usp_GetAsset_Export"
            Params.RootName = "Asset_Export"
            Params.RootDisplayName = "Asset_Export"
            Dim errLocation As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                ' The For bound is read once, so each entry present at the start is taken once and
                ' re-added only if it has not expired. Because the default backing store is a
                ' queue, re-added entries go behind the untouched ones and are not taken twice.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Ordering by ExpiryDateTime descending means that when several entries qualify,
                ' the one that expires last is reused.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated entry holds only the first MaxRows rows of its query, so
                    ' narrowing it could miss rows. It is reused only when every filter is
                    ' identical, with Nothing matching only Nothing.
                    If item.IsMaxRows Then
                        If Not ExactMatch(item.DeliveryFromDate, DeliveryFromDate) Then Continue For
                        If Not ExactMatch(item.DeliveryToDate, DeliveryToDate) Then Continue For
                        If Not ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                        If Not ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                        If Not ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                        If Not ExactMatch(item.BadgeClientID, BadgeClientID) Then Continue For
                        If Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                        If Not ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) Then Continue For
                        If Not ExactMatch(item.FilterServiceTypeID, FilterServiceTypeID) Then Continue For
                        If Not ExactMatch(item.IsInStorage, IsInStorage) Then Continue For
                        If Not ExactMatch(item.IsNotInStorage, IsNotInStorage) Then Continue For
                        If Not ExactMatch(item.LabelClientID, LabelClientID) Then Continue For
                        If Not ExactMatch(item.ManufacturerID, ManufacturerID) Then Continue For
                        If Not ExactMatch(item.ManufactureYear, ManufactureYear) Then Continue For
                        If Not ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                        If Not ExactMatch(item.ServiceContractID, ServiceContractID) Then Continue For
                        If Not ExactMatch(item.HasNoManufactureYear, HasNoManufactureYear) Then Continue For
                        If Not ExactMatch(item.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
                        If Not ExactMatch(item.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName) Then Continue For
                        If Not ExactMatch(item.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID) Then Continue For
                        If Not ExactMatch(item.LocationID, LocationID) Then Continue For
                        If Not ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) Then Continue For
                        If Not ExactMatch(item.InStockStockLocationName, InStockStockLocationName) Then Continue For
                        If Not ExactMatch(item.InStockStockLocationNo, InStockStockLocationNo) Then Continue For
                        If Not ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) Then Continue For
                        If Not ExactMatch(item.ReturnReasonID, ReturnReasonID) Then Continue For
                        If Not ExactMatch(item.ModelGroupID, ModelGroupID) Then Continue For
                        If Not ExactMatch(item.WorkflowTypeID, WorkflowTypeID) Then Continue For

                        Params = item
                        Exit For
                    End If
                    ' A complete entry is reused when each cached filter is either unset or equal
                    ' to the requested one, so the request may be narrower. Example: cached
                    ' AssetTypeID Nothing and requested 5 is a hit, and ApplyLinq keeps type 5;
                    ' cached 5 and requested Nothing is a miss. For the Boolean flags a cached
                    ' False counts as unset. The delivery dates and the three Filter...ID values
                    ' must match exactly because ApplyLinq is not given them.
                    If ExactMatch(item.DeliveryFromDate, DeliveryFromDate) AndAlso
                        ExactMatch(item.DeliveryToDate, DeliveryToDate) AndAlso
                        (Not item.AssetModelID.HasValue OrElse ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
                        (item.AssetSerialNo Is Nothing OrElse ExactMatch(item.AssetSerialNo, AssetSerialNo)) AndAlso
                        (Not item.AssetTypeID.HasValue OrElse ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
                        (Not item.BadgeClientID.HasValue OrElse ExactMatch(item.BadgeClientID, BadgeClientID)) AndAlso
                        (Not item.ConsignmentClientID.HasValue OrElse ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) AndAlso
                        ExactMatch(item.FilterAssetStatusID, FilterAssetStatusID) AndAlso
                        ExactMatch(item.FilterServiceTypeID, FilterServiceTypeID) AndAlso
                        (Not item.IsInStorage OrElse item.IsInStorage = IsInStorage) AndAlso
                        (Not item.IsNotInStorage OrElse item.IsNotInStorage = IsNotInStorage) AndAlso
                        (Not item.LabelClientID.HasValue OrElse ExactMatch(item.LabelClientID, LabelClientID)) AndAlso
                        (Not item.ManufacturerID.HasValue OrElse ExactMatch(item.ManufacturerID, ManufacturerID)) AndAlso
                        (Not item.ManufactureYear.HasValue OrElse ExactMatch(item.ManufactureYear, ManufactureYear)) AndAlso
                        (Not item.SalesOrderID.HasValue OrElse ExactMatch(item.SalesOrderID, SalesOrderID)) AndAlso
                        (Not item.ServiceContractID.HasValue OrElse ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso
                        (Not item.HasNoManufactureYear OrElse item.HasNoManufactureYear = HasNoManufactureYear) AndAlso
                        (Not item.CriticalFailureCategoryID.HasValue OrElse ExactMatch(item.CriticalFailureCategoryID, CriticalFailureCategoryID)) AndAlso
                        (item.InStockHandlingUnitStockLocationName Is Nothing OrElse ExactMatch(item.InStockHandlingUnitStockLocationName, InStockHandlingUnitStockLocationName)) AndAlso
                        (Not item.InStockStockLocationStockLocationID.HasValue OrElse ExactMatch(item.InStockStockLocationStockLocationID, InStockStockLocationStockLocationID)) AndAlso
                        (Not item.LocationID.HasValue OrElse ExactMatch(item.LocationID, LocationID)) AndAlso
                        ExactMatch(item.FilterAssetMatchTypeID, FilterAssetMatchTypeID) AndAlso
                        (item.InStockStockLocationName Is Nothing OrElse ExactMatch(item.InStockStockLocationName, InStockStockLocationName)) AndAlso
                        (Not item.InStockStockLocationNo.HasValue OrElse ExactMatch(item.InStockStockLocationNo, InStockStockLocationNo)) AndAlso
                        (Not item.CompositeOwnerClientID.HasValue OrElse ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID)) AndAlso
                        (Not item.ReturnReasonID.HasValue OrElse ExactMatch(item.ReturnReasonID, ReturnReasonID)) AndAlso
                        (Not item.ModelGroupID.HasValue OrElse ExactMatch(item.ModelGroupID, ModelGroupID)) AndAlso
                        (Not item.WorkflowTypeID.HasValue OrElse ExactMatch(item.WorkflowTypeID, WorkflowTypeID)) Then

                        Params = item
                        Exit For
                    End If
                Next

                ' No hit, so query the database. CacheItemID and the ID passed to Finalise are
                ' separate Ticks readings.
                If Params.MasterData Is Nothing Then
                    Params.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, expiry and row limit are read from the data layer on each miss.
                    ' A change there therefore affects only new entries.
                    Params.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_Export)
                    Params.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_Export)
                    Params.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_Export)

                    Dim cmn As New Connection
                    Dim adp As New SqlDataAdapter
                    Dim ds As New DataTable

                    Dim ID As Long = DateTime.Now.Ticks
                    ' Keeps the parameter list on the item alongside the results it produced.
                    Params.Parameters = Params.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception so the general Catch records it
                        ' through Finalise like any other failure.
                        If Not cmn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cmn.ConnectionError)
                        End If

                        Dim cmd As New SqlCommand
                        With cmd
                            .Connection = cmn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = Params.QueryTimeout
                            .CommandText = Params.ProcName
                            .Parameters.AddRange(Params.SQLParameters.ToArray)
                        End With

                        adp.SelectCommand = cmd
                        ' Suspends notifications, index maintenance and constraint checks while
                        ' the adapter fills the table.
                        ds.BeginLoadData()
                        adp.Fill(ds)
                        ds.EndLoadData()

                        ' If MaxRows is Nothing the comparison yields Nothing, which If treats as
                        ' False, so no trimming occurs. Example: MaxRows 1000 and 1500 rows
                        ' returned sets IsMaxRows and keeps the first 1000 rows.
                        If ds.Rows.Count > Params.MaxRows Then
                            Params.IsMaxRows = True
                            ds = ds.AsEnumerable.Take(Params.MaxRows.Value).CopyToDataTable
                        End If

                        Params.MasterData = ds
                        ' Reached only after Fill succeeds, so a failed query never enters the
                        ' cache.
                        CacheItemList.Add(Params)
                        Params.Finalise(errLocation, ID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' Finalise takes a SqlException in its fifth argument and any other
                        ' exception in its fourth.
                        Params.Finalise(errLocation, ID, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        Params.Finalise(errLocation, ID, Nothing, ex, Nothing, False)
                    Finally
                        cmn?.CloseConn()
                        cmn.Dispose()
                        adp.Dispose()
                    End Try

                    ' A failed query returns at once, skipping the max-rows callback and
                    ' ApplyLinq.
                    If Not Params.Success Then
                        Return Params
                    End If
                End If

                ' Fires both for a freshly truncated result and for a reused truncated entry.
                If Params.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(Params)
                End If

                ' Narrows the chosen entry's rows by the filters the cache search allowed to
                ' differ. Arguments that had to match exactly are not passed, because the
                ' procedure already applied them.
                Return Params.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, BadgeClientID, ConsignmentClientID, IsInStorage, IsNotInStorage, LabelClientID, ManufacturerID, ManufactureYear, SalesOrderID, ServiceContractID, HasNoManufactureYear, CriticalFailureCategoryID, InStockHandlingUnitStockLocationName, InStockStockLocationStockLocationID, LocationID, InStockStockLocationName, InStockStockLocationNo, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID)

            Finally
                ' Runs on every exit, including cache hits, where the show callback was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

End Namespace

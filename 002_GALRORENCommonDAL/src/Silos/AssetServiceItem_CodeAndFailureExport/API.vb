' Serves asset service item code-and-failure export queries through an in-memory cache of stored
' procedure results. Get first drops expired entries from the shared collection, then looks for a
' cached result whose filters cover the request. On a miss it runs the stored procedure with the
' request's parameters, stores the resulting table and adds the entry to the collection. Either
' way, the chosen entry is narrowed in memory by ApplyLinq before it is returned, while APSV
' callbacks show and hide a busy indicator and report results that hit the row limit.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.AssetServiceItem_CodeAndFailureExport
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe store shared by every call to Get on this instance; entries stay until a later
    ''' Get finds them past their ExpiryDateTime.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetServiceItem_CodeAndFailureExport"
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' True only when exactly one entry has the given ID, so a duplicated ID gives False just as a
    ''' missing one does.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    ''' <summary>
    ''' On failure the item is returned unfiltered after Finalise has recorded the error, so callers
    ''' should check Success before reading the data.
    ''' </summary>
    Public Function [Get](Optional ProcessedFromDate As DateTime? = Nothing, Optional ProcessedToDate As DateTime? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional FailureCategoryID As Integer? = Nothing, Optional FilterAssetServiceItemStatusID As Integer? = Nothing, Optional IsInStock As Boolean = False, Optional IsLast As Boolean = False, Optional RepairSuccessYNAnswerID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional ServiceItemTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
        ' Holds the request filters; on a cache hit it is replaced by the matching entry, so the
        ' settings assigned below only matter on a miss.
        Dim newCacheItem As New CacheItem(ProcessedFromDate, ProcessedToDate, AssetModelID, AssetSerialNo, AssetTypeID, FailureCategoryID, FilterAssetServiceItemStatusID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID, ConsignmentClientID)
        newCacheItem.ProcName = "usp_GetAssetServiceItem_CodeAndFailureExport"
        newCacheItem.RootName = "AssetServiceItem_CodeAndFailureExport"
        newCacheItem.RootDisplayName = "AssetServiceItem_CodeAndFailureExport"
        Dim ErrorMessage As String = Nothing
        ' Records activity on every call, hit or miss.
        APSV.LastActivityDateTime = Date.Now
        Try

            'Remove expired items
            For sweepIndex As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If Not CacheItemList.TryTake(takenItem) Then Exit For
                If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            'Look through the list of items that are mostly likely to find a match first to find a match quicker
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' A truncated result is missing rows, so it can only serve a request with exactly
                ' the same filters.
                If item.IsMaxRows Then
                    If Not (GeneralHelpers.ExactMatch(item.ProcessedFromDate, ProcessedFromDate) AndAlso GeneralHelpers.ExactMatch(item.ProcessedToDate, ProcessedToDate) AndAlso GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.FailureCategoryID, FailureCategoryID) AndAlso GeneralHelpers.ExactMatch(item.FilterAssetServiceItemStatusID, FilterAssetServiceItemStatusID) AndAlso GeneralHelpers.ExactMatch(item.IsInStock, New Boolean?(IsInStock)) AndAlso GeneralHelpers.ExactMatch(item.IsLast, New Boolean?(IsLast)) AndAlso GeneralHelpers.ExactMatch(item.RepairSuccessYNAnswerID, RepairSuccessYNAnswerID) AndAlso GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso GeneralHelpers.ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) AndAlso GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) Then Continue For
                    newCacheItem = item
                    Exit For
                Else
                    ' For a complete result the dates and status must match exactly, but a filter
                    ' left empty in the cached entry covers any requested value, because ApplyLinq
                    ' narrows the rows later. Example: a cached entry with no AssetModelID serves
                    ' a request for AssetModelID 5.
                    If Not (GeneralHelpers.ExactMatch(item.ProcessedFromDate, ProcessedFromDate) AndAlso GeneralHelpers.ExactMatch(item.ProcessedToDate, ProcessedToDate)) Then Continue For
                    If item.AssetModelID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                    If item.AssetSerialNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                    If item.AssetTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                    If item.FailureCategoryID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.FailureCategoryID, FailureCategoryID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(item.FilterAssetServiceItemStatusID, FilterAssetServiceItemStatusID) Then Continue For
                    ' A cached False covers requests for both True and False, while a cached True
                    ' only serves True.
                    If item.IsInStock AndAlso Not item.IsInStock = IsInStock Then Continue For
                    If item.IsLast AndAlso Not item.IsLast = IsLast Then Continue For
                    If item.RepairSuccessYNAnswerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.RepairSuccessYNAnswerID, RepairSuccessYNAnswerID) Then Continue For
                    If item.ServiceContractID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then Continue For
                    If item.ServiceItemTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ServiceItemTypeID, ServiceItemTypeID) Then Continue For
                    If item.ConsignmentClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                    newCacheItem = item
                    Exit For
                End If
            Next
            ' Nothing here means no cached entry matched, so the data has to be fetched.
            If newCacheItem.MasterData Is Nothing Then
                ' The tick count gives the new entry the ID that CacheExists looks up.
                newCacheItem.CacheItemID = Date.Now.Ticks
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureExport)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureExport)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetServiceItem_CodeAndFailureExport)
                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim LogID As Long = Date.Now.Ticks
                newCacheItem.Parameters = newCacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke
                    ' A failed open throws the connection error, which the general Catch passes to
                    ' Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        cmd = New SqlClient.SqlCommand
                        With cmd
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = newCacheItem.QueryTimeout
                            .CommandText = newCacheItem.ProcName
                            .Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                        End With
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' Example: with MaxRows 1000 and 1500 rows returned, only the first 1000
                        ' are kept and the entry is flagged. When MaxRows has no value the
                        ' comparison yields Nothing, which If treats as False, so nothing is cut.
                        If dt.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        newCacheItem.MasterData = dt
                        ' Only reached after a successful fill, so failed queries are never
                        ' cached.
                        CacheItemList.Add(newCacheItem)
                        newCacheItem.Finalise(ErrorMessage, LogID, Nothing, Nothing, Nothing, False)
                    End If
                Catch EX As SqlClient.SqlException
                    ' SqlException and other exceptions go to different Finalise arguments, and
                    ' neither is rethrown.
                    newCacheItem.Finalise(ErrorMessage, LogID, Nothing, Nothing, EX, False)
                Catch ex As Exception
                    newCacheItem.Finalise(ErrorMessage, LogID, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the fill succeeded or threw, so the connection and adapter are
                    ' released on every path.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed entry is returned without ApplyLinq or the max-rows callback.
                If newCacheItem.Success = False Then Return newCacheItem
            End If
            ' Runs for cache hits as well as fresh fetches, so every truncated result is reported.
            If newCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If
            ' Dates and status are not passed here because they were sent to the procedure and
            ' matched exactly above.
            Return newCacheItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, FailureCategoryID, IsInStock, IsLast, RepairSuccessYNAnswerID, ServiceContractID, ServiceItemTypeID, ConsignmentClientID)
        Finally
            ' Runs on every exit from Get, including cache hits where the indicator was never
            ' shown.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function
End Class
Public Class CacheExpiry
End Class
End Namespace

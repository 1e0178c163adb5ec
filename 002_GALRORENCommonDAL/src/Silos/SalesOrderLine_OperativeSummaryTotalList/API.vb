' Serves the operative summary totals from an in-memory cache and falls back to the
' usp_GetSalesOrderLine_OperativeSummaryTotalList stored procedure when no usable entry exists.
' Each Get call first sweeps expired entries out of the shared collection, then looks for a cached
' entry whose filters cover the request, newest expiry first. On a miss it fills a DataTable from
' SQL Server, caps it at the configured row limit and caches it. Every successful result passes
' through CacheItem.ApplyLinq, so callers get a filtered copy and never the cached table itself.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_OperativeSummaryTotalList

    Public Class API

        ''' <summary>
        ''' Set once by the constructor and used for every database open in Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; BlockingCollection allows concurrent TryTake
        ''' and Add, and its default queue ordering is what the expiry sweep relies on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_OperativeSummaryTotalList"

        ''' <summary>
        ''' True only when exactly one cached entry has this id; no match or duplicate ids both give
        ''' False. As the default property it can be read as api(id).
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every filter is optional; a Nothing filter is passed to the procedure as is and, for
        ''' ProcessedByUID and UserRoleID, means no in-memory filtering.
        ''' </summary>
        Public Function [Get](Optional DateFrom As Date? = Nothing,
                              Optional DateTo As Date? = Nothing,
                              Optional AssetModelID As Integer? = Nothing,
                              Optional AssetTypeID As Integer? = Nothing,
                              Optional ConsignmentClientID As Integer? = Nothing,
                              Optional ProcessedByUID As Integer? = Nothing,
                              Optional ServiceContractID As Integer? = Nothing,
                              Optional UserRoleID As Integer? = Nothing) As CacheItem

            ' Starts unfetched, with MasterData Nothing; it is kept only if the search below finds
            ' no reusable entry.
            Dim cacheEntry As New CacheItem(DateFrom,
                                            DateTo,
                                            AssetModelID,
                                            AssetTypeID,
                                            ConsignmentClientID,
                                            ProcessedByUID,
                                            ServiceContractID,
                                            UserRoleID)
            cacheEntry.ProcName = "usp_GetSalesOrderLine_OperativeSummaryTotalList"
            cacheEntry.RootName = "SalesOrderLine_OperativeSummaryTotalList"
            cacheEntry.RootDisplayName = "SalesOrderLine_OperativeSummaryTotalList"

            Dim psn As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                'Remove expired cache entries
                For i As Integer = 1 To CacheItemList.Count
                    Dim expired As CacheItem = Nothing
                    ' Each pass removes the head entry and appends it again only if it has not yet
                    ' expired, so Count passes over the queue visit each entry once and drop the
                    ' rest.
                    If CacheItemList.TryTake(expired) AndAlso expired.ExpiryDateTime > Date.Now Then CacheItemList.Add(expired)
                Next

                'Find any existing/matching cache entry
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A capped entry holds only its first MaxRows rows, so it is reused only when
                    ' all eight filters match exactly; a narrower request could need rows that
                    ' were cut off.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID) AndAlso GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then
                            cacheEntry = item
                            Exit For
                        End If
                    Else
                        ' An uncapped entry fetched with ProcessedByUID or UserRoleID left as
                        ' Nothing holds every value of that column, so it serves any request
                        ' value. For example, an entry with ProcessedByUID Nothing serves a
                        ' request for 5, and ApplyLinq then keeps only the rows for 5.
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso
                        (Not item.ProcessedByUID.HasValue OrElse GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID)) AndAlso
                        GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso
                        (Not item.UserRoleID.HasValue OrElse GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID)) Then
                            cacheEntry = item
                            Exit For
                        End If
                    End If
                Next

                ' Still Nothing only when no cached entry matched, because a reused entry always
                ' has data.
                If cacheEntry.MasterData Is Nothing Then

                    'we have not found a matching current cache entry so we must get the data from source
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are looked up per procedure; the entry id is the
                    ' tick count at fetch time.
                    cacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummaryTotalList)
                    cacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummaryTotalList)
                    cacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummaryTotalList)

                    Dim connection As New Connection
                    Dim sqlComm As SqlCommand
                    Dim sqlDA As New SqlDataAdapter
                    Dim DT As New DataTable

                    ' Start ticks that Finalise receives along with the outcome.
                    Dim psp As Long = Date.Now.Ticks
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an Exception that the general Catch below hands to
                        ' Finalise, so it does not escape Get.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        sqlComm = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheEntry.QueryTimeout,
                            .CommandText = cacheEntry.ProcName
                            }
                        ' SQLParameters builds new SqlParameter objects on each read; one
                        ' parameter cannot belong to two collections, so this set is separate from
                        ' the one stored in Parameters.
                        sqlComm.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                        sqlDA.SelectCommand = sqlComm

                        ' Suspends notifications and constraint checks while Fill loads rows.
                        DT.BeginLoadData()
                        sqlDA.Fill(DT)
                        DT.EndLoadData()

                        ' With MaxRows 1000 and 1500 rows returned, the first 1000 are kept and
                        ' IsMaxRows is set. If MaxRows is Nothing the comparison yields Nothing,
                        ' which If treats as False, so nothing is cut.
                        If DT.Rows.Count > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
                        End If
                        cacheEntry.MasterData = DT

                        ' Reached only after a successful fill, so a failed fetch never enters the
                        ' cache.
                        CacheItemList.Add(cacheEntry)

                        cacheEntry.Finalise(psn, psp)

                    Catch sqlEx As SqlException
                        ' SQL errors go to Finalise in the fifth argument slot; all other
                        ' exceptions go in the fourth, below.
                        cacheEntry.Finalise(psn, psp, , , sqlEx)
                    Catch ex As Exception
                        cacheEntry.Finalise(psn, psp, , ex)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released even when Fill throws.
                        connection?.CloseConn()
                        connection.Dispose()
                        sqlDA.Dispose()
                    End Try

                    If Not cacheEntry.Success Then Return cacheEntry 'failed to get source data so the cache entry has no usable data

                End If

                If cacheEntry.IsMaxRows Then
                    ' Fires for every capped result, whether it was just fetched or taken from the
                    ' cache.
                    APSV.HandleDALIsMaxRows?.Invoke(cacheEntry)
                End If

                'apply linq filter and return
                Return cacheEntry.ApplyLinq(ProcessedByUID, UserRoleID)

            Finally
                ' Runs on every exit, including cache hits and failed fetches.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

End Namespace

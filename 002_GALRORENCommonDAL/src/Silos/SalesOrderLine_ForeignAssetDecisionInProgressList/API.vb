' Serves the results of the stored procedure
' usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList from an in-memory cache keyed by five
' optional nullable filter IDs. Get first drops expired entries from the shared collection. It
' then looks for a cached item whose stored filters cover the request. Only on a miss does it open
' a connection, fill a DataTable, cut it to MaxRows and add the item to the collection. On success
' the caller gets a new CacheItem from ApplyLinq, narrowed to the requested filters. On a failed
' load the caller gets the unloaded item, carrying the result recorded by Finalise.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ForeignAssetDecisionInProgressList

    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by every Get call on this instance, and the only store of cached results.
        ''' BlockingCollection lets concurrent calls TryTake and Add without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_ForeignAssetDecisionInProgressList"
        ''' <summary>
        ''' True only when exactly one cached item has this ID. IDs come from DateTime.Now.Ticks at
        ''' load time, so two items sharing a tick make this return False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' ConsignmentClientID must always match the cached item exactly. The other four filters
        ''' act as wildcards when the cached item was loaded with Nothing for them.
        ''' </summary>
        Public Function [Get](
                Optional AssetModelID As Integer? = Nothing,
                Optional AssetTypeID As Integer? = Nothing,
                Optional ConsignmentClientID As Integer? = Nothing,
                Optional ForeignAssetActionTextID As Integer? = Nothing,
                Optional CompositeBadgeLabelClientID As Integer? = Nothing
        ) As CacheItem

            'if required, used for detailed loging and exception message 
            Dim CacheItem As New CacheItem(AssetModelID, AssetTypeID, ConsignmentClientID, ForeignAssetActionTextID, CompositeBadgeLabelClientID)
            CacheItem.ProcName = "usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList"
            CacheItem.RootName = "SalesOrderLine_ForeignAssetDecisionInProgressList"
            CacheItem.RootDisplayName = "SalesOrderLine_ForeignAssetDecisionInProgressList"
            Dim ex As String = Nothing

            ' Stamped on every call, whether the result is served from cache or loaded.
            APSV.LastActivityDateTime = DateTime.Now

            ' The outer Finally hides the hourglass on every exit, including the early Return and
            ' any exception from ApplyLinq. Note that ShowDALHourGlass is invoked only on a cache
            ' miss.
            Try

                ' Expire out of date cache items.
                ' Our cache should be tested for stored items that have expired before 
                ' accessing the cache.

                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Rotates the queue once, because Count is read when the loop starts. Each
                    ' item is taken, and only unexpired ones are re-added at the back (the default
                    ' backing store is a FIFO queue). For example, 3 items with 1 expired leaves
                    ' 2.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Loop through the cache to find a match.
                ' If it is present we will return it to the caller.

                For Each Cachetem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

                    ' A truncated item holds only the first MaxRows rows. It may therefore serve
                    ' only a request with identical filters; reusing it as a wildcard would
                    ' silently miss rows past the cutoff. Continue For skips the broader check
                    ' below.
                    If Cachetem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(Cachetem.AssetModelID, AssetModelID) _
                            AndAlso GeneralHelpers.ExactMatch(Cachetem.AssetTypeID, AssetTypeID) _
                            AndAlso GeneralHelpers.ExactMatch(Cachetem.ConsignmentClientID, ConsignmentClientID) _
                            AndAlso GeneralHelpers.ExactMatch(Cachetem.ForeignAssetActionTextID, ForeignAssetActionTextID) _
                            AndAlso GeneralHelpers.ExactMatch(Cachetem.CompositeBadgeLabelClientID, CompositeBadgeLabelClientID) Then
                            CacheItem = Cachetem
                            Exit For
                        Else
                            Continue For
                        End If
                    End If

                    ' Wildcard match: an item loaded with a null filter holds rows for every value
                    ' of that column, and ApplyLinq narrows them later. For example, a cached item
                    ' (Nothing, Nothing, 5, Nothing, Nothing) serves a request (12, Nothing, 5, 3,
                    ' Nothing). Iteration is ordered by ExpiryDateTime descending, so the freshest
                    ' matching item wins.
                    If Cachetem.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(Cachetem.AssetModelID, AssetModelID) Then
                        If Cachetem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(Cachetem.AssetTypeID, AssetTypeID) Then
                            ' Exact match only: ApplyLinq does not filter on the consignment
                            ' client, so the cached rows must already belong to that client.
                            If GeneralHelpers.ExactMatch(Cachetem.ConsignmentClientID, ConsignmentClientID) Then
                                If Cachetem.ForeignAssetActionTextID Is Nothing OrElse GeneralHelpers.ExactMatch(Cachetem.ForeignAssetActionTextID, ForeignAssetActionTextID) Then
                                    If Cachetem.CompositeBadgeLabelClientID Is Nothing OrElse GeneralHelpers.ExactMatch(Cachetem.CompositeBadgeLabelClientID, CompositeBadgeLabelClientID) Then
                                        CacheItem = Cachetem
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Still Nothing means no cached item matched, so CacheItem is the fresh instance
                ' built at the top of Get.
                If CacheItem.MasterData Is Nothing Then
                    '--------------------------------------------------------------------------
                    'MONITOR SQL CONNECTIONS
                    Dim ConnectionClass As Connection
                    '--------------------------------------------------------------------------

                    CacheItem.CacheItemID = DateTime.Now.Ticks
                    '--------------------------------------------------------------------------
                    'MONITOR SQL CONNECTIONS
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList)
                    '--------------------------------------------------------------------------
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList)
                    ' Get the default max rows for the cache
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ForeignAssetDecisionInProgressList)
                    ConnectionClass = New Connection
                    Dim myCMd As Microsoft.Data.SqlClient.SqlCommand
                    Dim myDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Tick value passed to Finalise on every outcome of this load.
                    Dim CacheLoadID As Long = DateTime.Now.Ticks
                    CacheItem.Parameters = CacheItem.SQLParameters

                    '--------------------------------------------------------------------------
                    'MONITOR SQL CONNECTIONS
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open throws, and the generic Catch below hands the connection
                        ' error text to Finalise.
                        If (Not ConnectionClass.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(ConnectionClass.ConnectionError)
                        Else
                            myCMd = New Microsoft.Data.SqlClient.SqlCommand With {
                                .Connection = ConnectionClass.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = CacheItem.QueryTimeout,
                                .CommandText = CacheItem.ProcName
                            }
                            ' The parameter list is read again here, so the command gets a
                            ' separate list instance from the one stored in Parameters.
                            myCMd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                            myDA.SelectCommand = myCMd

                            ' BeginLoadData suspends notifications, index maintenance and
                            ' constraints while Fill adds rows; EndLoadData restores them.
                            dt.BeginLoadData()
                            myDA.Fill(dt)
                            dt.EndLoadData()

                            Dim rowcount As Integer = dt.Rows.Count

                            ' Strictly greater than. With MaxRows 500, a result of 650 rows keeps
                            ' the first 500 and sets IsMaxRows, while exactly 500 rows is not
                            ' flagged.
                            If rowcount > CacheItem.MaxRows Then
                                ' Set IsMaxRows
                                CacheItem.IsMaxRows = True
                                dt = (dt.AsEnumerable.Take(CacheItem.MaxRows)).CopyToDataTable
                            End If

                            CacheItem.MasterData = dt
                            ' The item is cached as soon as its data is set, before Finalise runs.
                            CacheItemList.Add(CacheItem)
                            CacheItem.Finalise(ex, CacheLoadID)
                        End If

                    Catch SQLer As Microsoft.Data.SqlClient.SqlException
                        ' SqlException is caught before Exception so Finalise receives it in its
                        ' own argument slot.
                        CacheItem.Finalise(ex, CacheLoadID, , , SQLer)
                    Catch Er As Exception
                        CacheItem.Finalise(ex, CacheLoadID, , Er)
                    Finally
                        ' Closes the connection whether the fill succeeded or threw.
                        If ConnectionClass IsNot Nothing Then
                            ConnectionClass.CloseConn()
                        End If
                        ConnectionClass.Dispose()
                        myDA.Dispose()
                    End Try
                    '--------------------------------------------------------------------------
                    'END OF MONITORING SQL CONNECTIONS
                    If Not CacheItem.Success Then
                        ' Returned unfiltered so the caller can read Success and the error details
                        ' recorded by Finalise.
                        Return CacheItem
                    End If
                End If

                If CacheItem.IsMaxRows Then
                    ' Raised for truncated data whether it was just loaded or served from cache.
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                ' Only four filters are passed, because the cached rows were already loaded for
                ' the exact ConsignmentClientID.
                Return CacheItem.ApplyLinq(AssetModelID, AssetTypeID, ForeignAssetActionTextID, CompositeBadgeLabelClientID)
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

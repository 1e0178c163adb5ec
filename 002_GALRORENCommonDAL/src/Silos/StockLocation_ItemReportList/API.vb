' Answers item report requests from an in-memory cache and calls the stored procedure only when no
' cached result covers the request. Get drops expired entries, searches the rest for a compatible
' item, and on a miss fills a new item from the database, truncates it to MaxRows and caches it. A
' successful result then passes through ApplyLinq, which narrows the cached rows to the requested
' filters. Optional callbacks show and hide an hourglass and report truncation.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_ItemReportList

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_ItemReportList"

        ''' <summary>
        ''' This is the default property, so api(id) is valid. It is true only when exactly one
        ''' cached item carries that ID, so duplicate IDs report False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' The Boolean flags default to False, so an omitted flag is requested as False rather than
        ''' left unset.
        ''' </summary>
        Public Function [Get](Optional HasAsset As Boolean = Nothing, Optional HasNoAsset As Boolean = Nothing, Optional LocationID As Integer? = Nothing, Optional StockLocationStockLocationID As Integer? = Nothing, Optional StockLocationTypeID As Integer? = Nothing) As CacheItem

            Const cProcedureName As String = "usp_GetStockLocation_ItemReportList"
            Const cRootName As String = "StockLocation_ItemReportList"
            Dim infoMessage As String = Nothing

            Dim myCacheItem As New CacheItem(HasAsset, HasNoAsset, LocationID, StockLocationStockLocationID, StockLocationTypeID)

            myCacheItem.ProcName = cProcedureName
            myCacheItem.RootName = cRootName
            myCacheItem.RootDisplayName = cRootName

            APSV.LastActivityDateTime = Date.Now


            Try

                ' Count is read once. Each pass takes one entry and re-adds it only if it has not
                ' expired, so after Count passes each entry present at the start has been checked
                ' once and expired ones are gone. A failed TryTake just skips that pass.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated item lacks the rows beyond MaxRows, so filtering it in memory
                    ' could miss rows. It is reused only when every filter matches exactly.
                    If item.IsMaxRows Then
                        If Not item.HasAsset.ExactMatch(HasAsset) Then Continue For
                        If Not item.HasNoAsset.ExactMatch(HasNoAsset) Then Continue For
                        If Not item.LocationID.ExactMatch(LocationID) Then Continue For
                        If Not item.StockLocationStockLocationID.ExactMatch(StockLocationStockLocationID) Then Continue For
                        If Not item.StockLocationTypeID.ExactMatch(StockLocationTypeID) Then Continue For
                        myCacheItem = item
                        Exit For
                    Else
                        ' An untruncated item can serve a narrower request, because a cached flag
                        ' of False or a cached Nothing ID accepts any requested value and
                        ' ApplyLinq later drops the extra rows. For example, an item cached with
                        ' HasAsset False, LocationID 5 and no type serves a request for HasAsset
                        ' True, LocationID 5 and StockLocationTypeID 3. LocationID must always
                        ' match, since ApplyLinq does not filter on it.
                        If item.HasAsset AndAlso Not item.HasAsset = HasAsset Then Continue For
                        If item.HasNoAsset AndAlso Not item.HasNoAsset = HasNoAsset Then Continue For
                        If Not item.LocationID.ExactMatch(LocationID) Then Continue For
                        If item.StockLocationStockLocationID IsNot Nothing AndAlso Not item.StockLocationStockLocationID.ExactMatch(StockLocationStockLocationID) Then Continue For
                        If item.StockLocationTypeID IsNot Nothing AndAlso Not item.StockLocationTypeID.ExactMatch(StockLocationTypeID) Then Continue For
                        myCacheItem = item
                        Exit For
                    End If
                Next


                If myCacheItem.MasterData Is Nothing Then

                    myCacheItem.CacheItemID = Date.Now.Ticks
                    myCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_ItemReportList)
                    myCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_ItemReportList)
                    myCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_ItemReportList)

                    Dim cn As New Connection
                    Dim cm As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim cacheItemID = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the set added
                    ' to the command below is not the one stored in Parameters. A SqlParameter can
                    ' belong to only one command's collection.
                    myCacheItem.Parameters = myCacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not cn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        End If

                        cm = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = myCacheItem.QueryTimeout, .CommandText = myCacheItem.ProcName}
                        cm.Parameters.AddRange(myCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cm

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' With MaxRows 1000 and 1500 rows returned, the first 1000 rows are kept
                        ' and IsMaxRows is set.
                        If dt.Rows.Count > myCacheItem.MaxRows Then
                            myCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CInt(myCacheItem.MaxRows)).CopyToDataTable()
                        End If

                        myCacheItem.MasterData = dt

                        CacheItemList.Add(myCacheItem)

                        myCacheItem.Finalise(infoMessage, cacheItemID, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException

                        myCacheItem.Finalise(infoMessage, cacheItemID, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception

                        myCacheItem.Finalise(infoMessage, cacheItemID, Nothing, ex, Nothing, False)

                    Finally

                        cn?.CloseConn()
                        cn.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed fetch is returned as it is, without ApplyLinq filtering.
                    If Not myCacheItem.Success Then Return myCacheItem

                End If

                ' This fires for cache hits as well as fresh fetches whenever the chosen data is
                ' truncated.
                If myCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(myCacheItem)
                End If

                ' ApplyLinq builds a new item and a new table, so callers never hold the cached
                ' MasterData.
                Return myCacheItem.ApplyLinq(HasAsset, HasNoAsset, StockLocationStockLocationID, StockLocationTypeID)

            Finally
                ' This runs on every path, including early returns and cache hits where the
                ' hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


    End Class

End Namespace

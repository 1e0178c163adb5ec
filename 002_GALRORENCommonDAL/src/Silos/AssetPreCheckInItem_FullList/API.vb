Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetPreCheckInItem_FullList

    ''' <summary>
    ''' Per-filter data access for usp_GetAssetPreCheckInItem_FullList that keeps loaded results in
    ''' memory and reuses any entry whose rows cover the requested filters.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Entries are found by comparing their filter values, never by a key, so several entries
        ''' for different filter sets can live side by side.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetPreCheckInItem_FullList"
        Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
            Get
                ' True only when exactly one entry carries this ID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the filtered result on success; when the load fails, the unfiltered item is
        ''' returned so the caller can read its failure state.
        ''' </summary>
        Public Function [Get](Optional AddedFromDate As Date? = Nothing, Optional AddedToDate As Date? = Nothing, Optional CheckedInFromDate As Date? = Nothing, Optional CheckedInToDate As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional CheckedInByUID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ReturnReasonID As Integer? = Nothing, Optional TrackingCode As String = Nothing, Optional FilterAssetPreCheckInStatusID As Integer? = Nothing) As CacheItem

            ' Starts as a template holding the requested filters; it becomes the new cache entry
            ' when no cached entry can serve the request.
            Dim masterCacheItem As New CacheItem(AddedFromDate, AddedToDate, CheckedInFromDate, CheckedInToDate, AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, CheckedInByUID, ConsignmentClientID, ReturnReasonID, TrackingCode, FilterAssetPreCheckInStatusID) With {
                .ProcName = "usp_GetAssetPreCheckInItem_FullList",
                .RootName = "AssetPreCheckInItem_FullList",
                .RootDisplayName = "AssetPreCheckInItem_FullList"
            }
            Dim cacheKey As String = Nothing

            ' Stamped on every call, cache hit or not.
            APSV.LastActivityDateTime = Date.Now

            Try

                '##########################################################################################################################################################################################
                ' 1. Check the cache for a valid version of the item.  Remove any expired versions while scanning all versions of the object in Cache
                '##########################################################################################################################################################################################

                'Server version from memory.  May add db check for changes later on
                For scanIndex As Integer = 1 To CacheItemList.Count
                    'to free memory we will remove any objects that are expired
                    Dim takenItem As CacheItem = Nothing
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(takenItem)
                    End If
                Next

                ''' Note the difference from the Auto Generated version - we are using  stored procedure parameter(s) rather than the filter parameter(s) to pick the obect!
                For Each cachedItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)

                    'Get most recent and valid version of the object
                    If cachedItem.IsMaxRows Then

                        'Maxrows reached
                        'Maxrows overrides results expiry and unloads all objects with fewer rows that contain the row subset
                        'Test if the object contains the row subset of its parameter(s)

                        If Not ExactMatch(cachedItem.AddedFromDate, AddedFromDate) OrElse Not ExactMatch(cachedItem.AddedToDate, AddedToDate) OrElse Not ExactMatch(cachedItem.CheckedInFromDate, CheckedInFromDate) OrElse Not ExactMatch(cachedItem.CheckedInToDate, CheckedInToDate) OrElse Not ExactMatch(cachedItem.AddedByUID, AddedByUID) OrElse Not ExactMatch(cachedItem.AssetModelID, AssetModelID) OrElse Not ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) OrElse Not ExactMatch(cachedItem.AssetTypeID, AssetTypeID) OrElse Not ExactMatch(cachedItem.CheckedInByUID, CheckedInByUID) OrElse Not ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) OrElse Not ExactMatch(cachedItem.ReturnReasonID, ReturnReasonID) OrElse Not ExactMatch(cachedItem.TrackingCode, TrackingCode) OrElse Not ExactMatch(cachedItem.FilterAssetPreCheckInStatusID, FilterAssetPreCheckInStatusID) Then
                            'cannot substitute cache results
                            Continue For 'next must-have cache record
                        End If

                        ' A truncated entry holds only its first MaxRows rows, so it is no proof
                        ' of what other filter values would return; all thirteen filters must
                        ' match exactly.
                        masterCacheItem = cachedItem
                        GoTo FILTER 'already got the best one we will ever get

                    Else
                        'Maxrows not an issue for this object

                        If ExactMatch(cachedItem.AddedFromDate, AddedFromDate) AndAlso ExactMatch(cachedItem.AddedToDate, AddedToDate) AndAlso ExactMatch(cachedItem.CheckedInFromDate, CheckedInFromDate) AndAlso ExactMatch(cachedItem.CheckedInToDate, CheckedInToDate) Then
                            ' Dates and status must match exactly. Each other filter matches if
                            ' the entry was loaded without it, since it then holds a superset, or
                            ' with the same value. Example: an entry loaded with no AssetModelID
                            ' serves a request for AssetModelID 5, and ApplyLinq then gets the
                            ' requested values.
                            If Not cachedItem.AddedByUID.HasValue OrElse ExactMatch(cachedItem.AddedByUID, AddedByUID) Then
                                If Not cachedItem.AssetModelID.HasValue OrElse ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
                                    If cachedItem.AssetSerialNo Is Nothing OrElse ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then
                                        If Not cachedItem.AssetTypeID.HasValue OrElse ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                                            If Not cachedItem.CheckedInByUID.HasValue OrElse ExactMatch(cachedItem.CheckedInByUID, CheckedInByUID) Then
                                                If Not cachedItem.ConsignmentClientID.HasValue OrElse ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
                                                    If Not cachedItem.ReturnReasonID.HasValue OrElse ExactMatch(cachedItem.ReturnReasonID, ReturnReasonID) Then
                                                        If cachedItem.TrackingCode Is Nothing OrElse ExactMatch(cachedItem.TrackingCode, TrackingCode) Then
                                                            If ExactMatch(cachedItem.FilterAssetPreCheckInStatusID, FilterAssetPreCheckInStatusID) Then
                                                                ' Entries are scanned latest expiry first, so the
                                                                ' first match is the most recently loaded usable
                                                                ' one.
                                                                masterCacheItem = cachedItem
                                                                GoTo FILTER 'already got the best one we will ever get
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


' Reached by a cache hit, where MasterData is set, or when the loop ends without one, where it is
' still Nothing.
FILTER:
                ' Results cache is valid but may contain more than we need.  Filter the cache results with the passed parameter(s) 
                ' This could result in 0 rows being returned which is fine.
                ' Or the cache is entirely out of date in which case we will reload it by querying the stored procedure for all rows
                ' and then re-apply the filter.
                If masterCacheItem.MasterData Is Nothing Then
                    'Not found
                    'Not in the cache or invalid

                    'Create a new instance of the object and get from the database
                    masterCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are read on each load, so a new entry picks up
                    ' the current settings.
                    masterCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_FullList)
                    masterCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_FullList)
                    masterCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetPreCheckInItem_FullList)

                    Dim cn As Connection = New Connection()
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter()
                    Dim dt As New DataTable()

                    Dim timerStart As Long = Date.Now.Ticks 'tag how long the operation takes

                    'Add the object template's parameters to the stored proc
                    masterCacheItem.Parameters = masterCacheItem.SQLParameters

                    ' Failures are not rethrown; each branch records the outcome through Finalise,
                    ' and Success is checked after the Try.
                    Try
                        'Show the sand clock
                        APSV.ShowDALHourGlass?.Invoke()

                        'Connect to the server
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Turns a failed open into an exception, so it is recorded as a
                            ' general failure rather than an SQL one.
                            Throw New Exception(cn.ConnectionError)
                        End If

                        'Create the sql command
                        cmd = New SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = masterCacheItem.QueryTimeout,
                            .CommandText = masterCacheItem.ProcName
                        }

                        'Add parameters to the command
                        cmd.Parameters.AddRange(masterCacheItem.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        'Load the data table
                        dt.BeginLoadData()
                        ' BeginLoadData suspends constraint checks during the fill; EndLoadData
                        ' turns them back on and can throw, which lands in the general Catch.
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check if the dataset is maxed
                        If dt.Rows.Count > masterCacheItem.MaxRows Then
                            'retrieve data up to max rows only
                            masterCacheItem.IsMaxRows = True
                            ' Example: MaxRows 500 and 501 rows returned keeps the first 500 and
                            ' flags the entry as truncated.
                            dt = dt.AsEnumerable.Take(CInt(masterCacheItem.MaxRows)).CopyToDataTable

                        End If
                        masterCacheItem.MasterData = dt

                        ' Only reached after a successful fill, so a load that failed earlier is
                        ' not cached and the next call retries the database.
                        CacheItemList.Add(masterCacheItem)

                        masterCacheItem.Finalise(cacheKey, timerStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        'failed
                        masterCacheItem.Finalise(cacheKey, timerStart, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        'failed
                        masterCacheItem.Finalise(cacheKey, timerStart, Nothing, ex, Nothing, False)

                    Finally
                        'close the connection
                        cn?.CloseConn()
                        cn.Dispose()
                        da.Dispose()

                    End Try

                    If Not masterCacheItem.Success Then
                        Return masterCacheItem
                    End If

                End If

                ' Raised on cache hits as well, so the caller is told each time truncated data is
                ' served.
                If masterCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(masterCacheItem)
                End If

                'Whether from cache or from the new database query, apply the where filter and return the data to the client
                Return masterCacheItem.ApplyLinq(AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, CheckedInByUID, ConsignmentClientID, ReturnReasonID, TrackingCode)

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown;
                ' the null-conditional call allows no handler to be set.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

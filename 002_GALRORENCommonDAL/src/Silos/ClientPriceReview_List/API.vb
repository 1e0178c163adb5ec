' Serves the client price review list through an in-memory cache of CacheItem results, kept per
' API instance. Get first drops expired entries, then searches the remaining ones for a result
' that can answer the request. On a miss it runs the stored procedure with the stored credentials,
' trims the table to the configured row limit, and adds the result to the cache. Successful paths
' end with ApplyLinq, so the caller receives a filtered copy instead of the cached table.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPriceReview_List
Public Class API

#Region " Fields (3) "

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' The default BlockingCollection is backed by a concurrent queue, so the expiry sweep in Get
    ''' cycles the items in arrival order.
    ''' </summary>
    Private _CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Private _CacheName As String = "ClientPriceReview_List"

#End Region

#Region " Properties (3) "

    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem)
        Get
            Return _CacheItemList
        End Get
        Set(ByVal value As Concurrent.BlockingCollection(Of CacheItem))
            _CacheItemList = value
        End Set
    End Property

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or duplicate IDs give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Friend Property CacheName() As String
        Get
            Return _CacheName
        End Get
        Set(ByVal value As String)
            _CacheName = value
        End Set
    End Property

#End Region

#Region " Constructors and Destructors (1) "

    Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Methods (1) "

    Public Function [Get](Optional NextPriceReviewDueFromDate As Date? = Nothing,
                         Optional NextPriceReviewDueToDate As Date? = Nothing,
                         Optional PriceReviewFromDate As Date? = Nothing,
                         Optional PriceReviewToDate As Date? = Nothing,
                         Optional ClientID As Integer? = Nothing) As CacheItem

        'build local cacheitem
        Dim localCacheItem As New CacheItem(NextPriceReviewDueFromDate, NextPriceReviewDueToDate, PriceReviewFromDate, PriceReviewToDate, ClientID)

        With localCacheItem
            .ProcName = "usp_GetClientPriceReview_List"
            .RootName = "ClientPriceReview_List"
            .RootDisplayName = "ClientPriceReview_List"
        End With

        Dim errMsg As String = Nothing 'for cache guts

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' The outer Finally hides the hourglass on every exit, including the early return after a
        ' failed load and any exception from ApplyLinq.
        Try

            '-----cache guts start here---------------------------------
            'clean expired items from the cacheitem collection
            For i As Integer = 1 To CacheItemList.Count
                ' Takes each item once, with the count fixed at loop start, and puts back only
                ' unexpired ones, so a single pass drops expired entries. Example: three items
                ' with one expired leave two.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            Dim Master As CacheItem = localCacheItem
            ' Newest expiry first, so the most recently loaded matching entry wins.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                If item.IsMaxRows Then

                    ' A truncated table may lack rows for other clients, so it is reused only when
                    ' every filter, ClientID included, matches exactly.
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.NextPriceReviewDueFromDate, NextPriceReviewDueFromDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.NextPriceReviewDueToDate, NextPriceReviewDueToDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.PriceReviewFromDate, PriceReviewFromDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.PriceReviewToDate, PriceReviewToDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        Master = item
                        Exit For
                    End If

                Else

                    'someone with same parameters?
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.NextPriceReviewDueFromDate, NextPriceReviewDueFromDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.NextPriceReviewDueToDate, NextPriceReviewDueToDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.PriceReviewFromDate, PriceReviewFromDate) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.PriceReviewToDate, PriceReviewToDate) AndAlso ((item.ClientID Is Nothing) OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID)) Then
                        ' An untruncated entry also serves a request when it was loaded for all
                        ' clients (null ClientID), because ApplyLinq can narrow it in memory; the
                        ' dates must still match.
                        Master = item
                        Exit For
                    End If
                End If

            Next

            ' Only cached entries carry MasterData, so Nothing here means no match was found and
            ' the local item gets loaded.
            If Master.MasterData Is Nothing Then

                'get the data
                Master.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are read per stored procedure from the
                ' data layer settings.
                Master.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceReview_List)
                Master.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceReview_List)
                Master.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceReview_List)

                Dim connection As New DAL.Framework.Connection

                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                Dim executionId As Long = Date.Now.Ticks

                'set the parameters
                Master.Parameters = Master.SQLParameters

                ' Errors are recorded on Master through Finalise instead of propagating, and Get
                ' then checks Master.Success before going on.
                Try

                    'display hourglass
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    'open conn, set up command and adapter
                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        command = New SqlCommand With {
                             .Connection = connection.Conn,
                             .CommandType = CommandType.StoredProcedure,
                             .CommandTimeout = Master.QueryTimeout,
                             .CommandText = Master.ProcName
                         }

                        command.Parameters.AddRange(Master.SQLParameters.ToArray)

                        adapter.SelectCommand = command

                        'fill the table
                        table.BeginLoadData()
                        adapter.Fill(table) 'this will BLOCK
                        table.EndLoadData()

                        'Max rows?
                        Dim RowCount As Integer = table.Rows.Count
                        ' Example: with a limit of 500 and 742 rows returned, the first 500 are
                        ' kept and the item is flagged, which makes later cache lookups require an
                        ' exact match.
                        If RowCount > Master.MaxRows Then
                            Master.IsMaxRows = True
                            table = table.AsEnumerable.Take(Master.MaxRows).CopyToDataTable
                        End If

                        'assign the table
                        Master.MasterData = table

                        'add to cache
                        CacheItemList.Add(Master)

                        ' Finalise takes a SQL error in its fifth argument and any other exception
                        ' in its fourth; both are Nothing on success.
                        Master.Finalise(errMsg, executionId, Nothing, Nothing, Nothing, False)
                    Else
                        ' Thrown so the general catch below records the connection error through
                        ' Finalise.
                        Throw New Exception(connection.ConnectionError)
                    End If

                Catch sqlex As SqlException

                    'sql error
                    Master.Finalise(errMsg, executionId, Nothing, Nothing, sqlex, False)

                Catch ex As Exception

                    'some other error
                    Master.Finalise(errMsg, executionId, Nothing, ex, Nothing, False)

                Finally

                    'close connection
                    connection?.CloseConn()
                    ' CloseConn runs before Dispose, and both run whether the fetch succeeded or
                    ' threw.
                    connection.Dispose()

                    'dispose objects
                    adapter.Dispose()

                End Try

                'return if error
                If Not Master.Success Then Return Master

            End If

            'throw maxrows msg
            If Master.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(Master)
            '-----cache guts end here----------------------------------

            'call linqfilter
            Return Master.ApplyLinq(ClientID)

        Finally

            'hide hourglass
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace

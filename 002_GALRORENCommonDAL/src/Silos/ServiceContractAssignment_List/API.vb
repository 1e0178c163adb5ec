' Fetches service contract assignment list rows through a stored procedure and keeps each result
' in an in-memory cache owned by this API instance. Each Get call first drops expired cache items.
' It then looks for a cached item whose stored filters cover the request, trying the latest expiry
' first. Only when none covers it does it query the database, trim the result to a row limit and
' cache it. On success the caller gets a new item filtered by ApplyLinq, while APSV callbacks
' report the hour-glass and truncated results.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContractAssignment_List

    Public Class API

        ''' <summary>
        ''' Credentials used to open a new connection on each database fetch.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every cached result for this instance lives here; items leave it only when Get finds
        ''' them expired.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServiceContractAssignment_List"

        ''' <summary>
        ''' Default property, so api(id) works; returns False both when no item has the ID and when
        ''' more than one does.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim list = (From item In CacheItemList
                            Where item.CacheItemID = id)

                Return list.Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The six IDs are sent to the procedure as given; in ApplyLinq a Nothing value puts no
        ''' restriction on its column.
        ''' </summary>
        Public Function [Get] _
            (
                Optional ServiceContractID As Integer? = Nothing,
                Optional AssetTypeID As Integer? = Nothing,
                Optional ClientID As Integer? = Nothing,
                Optional ManufacturerID As Integer? = Nothing,
                Optional ModelGroupID As Integer? = Nothing,
                Optional AssetModelID As Integer? = Nothing
            ) As CacheItem

            Dim NewCacheItem As New CacheItem(
                ServiceContractID, AssetTypeID, ClientID, ManufacturerID, ModelGroupID, AssetModelID
            ) With {
                .ProcName = "usp_GetServiceContractAssignment_List",
                .RootName = "ServiceContractAssignment_List",
                .RootDisplayName = "ServiceContractAssignment_List"
            }

            Dim ex As String = Nothing

            ' Stamps activity on every call, whether or not the database is hit.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Count is read once, and a BlockingCollection is FIFO by default, so each item is
                ' taken and re-added exactly once; an item whose expiry has passed is simply not
                ' re-added.
                For i As Integer = 1 To CacheItemList.Count
                    Dim expiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
                Next

                ' Ordering by ExpiryDateTime descending means the most recently cached item that
                ' covers the request wins.
                For Each CacheItem In (From item In CacheItemList
                                       Order By item.ExpiryDateTime Descending)

                    ' Guarantee LINQ processing if possible
                    If CacheItem.IsMaxRows Then
                        ' A truncated item holds only part of its rows, so narrowing it with LINQ
                        ' could miss rows; it may serve only a request that ExactMatch accepts on
                        ' all six IDs.
                        If (Not ExactMatch(CacheItem.ServiceContractID, ServiceContractID)) OrElse
                            (Not ExactMatch(CacheItem.AssetTypeID, AssetTypeID)) OrElse
                            (Not ExactMatch(CacheItem.ClientID, ClientID)) OrElse
                            (Not ExactMatch(CacheItem.ManufacturerID, ManufacturerID)) OrElse
                            (Not ExactMatch(CacheItem.ModelGroupID, ModelGroupID)) OrElse
                            (Not ExactMatch(CacheItem.AssetModelID, AssetModelID)) Then
                            Continue For
                        End If
                        NewCacheItem = CacheItem
                        Exit For
                    End If

                    ' A complete item can serve a narrower request: an item cached with
                    ' ManufacturerID Nothing can answer a request for ManufacturerID 7, because
                    ' ApplyLinq filters that column afterwards. AssetTypeID and ClientID must
                    ' always match, since ApplyLinq never filters on them.
                    If (Not CacheItem.ServiceContractID.HasValue) OrElse ExactMatch(CacheItem.ServiceContractID, ServiceContractID) Then
                        If ExactMatch(CacheItem.AssetTypeID, AssetTypeID) AndAlso
                        ExactMatch(CacheItem.ClientID, ClientID) Then
                            If (Not CacheItem.ManufacturerID.HasValue) OrElse ExactMatch(CacheItem.ManufacturerID, ManufacturerID) Then
                                If (Not CacheItem.ModelGroupID.HasValue) OrElse ExactMatch(CacheItem.ModelGroupID, ModelGroupID) Then
                                    If (Not CacheItem.AssetModelID.HasValue) OrElse ExactMatch(CacheItem.AssetModelID, AssetModelID) Then
                                        NewCacheItem = CacheItem
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Items are cached only after MasterData is set, so Nothing here means no cached
                ' item was chosen.
                If NewCacheItem.MasterData Is Nothing Then

                    ' The tick count becomes the ID that CacheExists looks up.
                    NewCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are read per procedure from the data layer
                    ' before the query runs.
                    NewCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContractAssignment_List)
                    NewCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContractAssignment_List)
                    NewCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContractAssignment_List)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim LocalDT As New DataTable

                    Dim startTicks As Long = Date.Now.Ticks

                    NewCacheItem.Parameters = NewCacheItem.SQLParameters

                    Try

                        ' The hour-glass is shown only on the database path, but it is hidden in
                        ' the outer Finally on every path.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception and recorded by the general
                        ' catch below.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = NewCacheItem.QueryTimeout,
                        .CommandText = NewCacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(NewCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraints while
                        ' Fill loads, and EndLoadData restores them.
                        LocalDT.BeginLoadData()
                        da.Fill(LocalDT)
                        LocalDT.EndLoadData()

                        ' Example: MaxRows 500 and 520 rows gives IsMaxRows True and keeps the
                        ' first 500. If MaxRows is Nothing, the comparison is Nothing, which If
                        ' treats as False, so nothing is trimmed.
                        If LocalDT.Rows.Count > NewCacheItem.MaxRows Then
                            NewCacheItem.IsMaxRows = True
                            LocalDT = LocalDT.AsEnumerable.Take(NewCacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        NewCacheItem.MasterData = LocalDT

                        ' Only successfully filled results reach the cache; both catch paths skip
                        ' this.
                        CacheItemList.Add(NewCacheItem)

                        ' Success passes no exceptions; the SqlException catch fills the fifth
                        ' argument and the general catch fills the fourth.
                        NewCacheItem.Finalise _
                        (
                            ex, startTicks,
                            Nothing,
                            Nothing,
                            Nothing,
                            False
                        )

                    Catch sql_ex As SqlException

                        NewCacheItem.Finalise _
                        (
                            ex, startTicks,
                            Nothing,
                            Nothing,
                            sql_ex,
                            False
                        )

                    Catch app_ex As Exception

                        NewCacheItem.Finalise _
                        (
                           ex, startTicks,
                           Nothing,
                           app_ex,
                           Nothing,
                           False
                        )

                    Finally

                        ' Runs on success and failure alike, releasing the connection and adapter.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed item returns here, unfiltered and skipping ApplyLinq.
                    If Not NewCacheItem.Success Then Return NewCacheItem

                End If

                ' Raised for a truncated result whether it came from the cache or the database.
                If NewCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(NewCacheItem)
                ' ApplyLinq returns a new item, so the cached item's rows are never narrowed.
                ' AssetTypeID and ClientID are not passed because they already matched.
                Return NewCacheItem.ApplyLinq(ServiceContractID, ManufacturerID, ModelGroupID, AssetModelID)

            Finally
                ' Runs on every exit, including the early return and exceptions.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

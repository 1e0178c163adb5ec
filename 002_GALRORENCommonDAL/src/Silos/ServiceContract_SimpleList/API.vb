' Serves service-contract simple-list lookups from an in-memory cache and runs the stored
' procedure only when no cached item covers the requested filters. Get first drops expired items.
' It then looks for a reusable item among those left. On a miss it fills a DataTable, trims it to
' MaxRows, adds it to the shared collection and finalises it. Successful results are narrowed
' through ApplyLinq, and the outer Finally always calls the hide-hourglass callback.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ServiceContract_SimpleList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this ID, so both zero items and
                ' duplicates give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "ServiceContract_SimpleList"
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](
            Optional ClientID? As Integer = Nothing,
            Optional AssetTypeID? As Integer = Nothing,
            Optional ServiceTypeID? As Integer = Nothing,
            Optional ConsignmentClientID? As Integer = Nothing,
            Optional IsActive As Boolean = Nothing,
            Optional IsNotQuarantine As Boolean = Nothing,
            Optional IsNotRepatriation As Boolean = Nothing,
            Optional IsConfirmed As Boolean = Nothing
        ) As CacheItem

            ' Starts as a fresh item built from the request; a matching cached item replaces it,
            ' and the MasterData check below decides whether a query is needed.
            Dim CI As New CacheItem(ClientID, AssetTypeID, ServiceTypeID, ConsignmentClientID, IsActive, IsNotQuarantine, IsNotRepatriation, IsConfirmed)
            CI.ProcName = "usp_GetServiceContract_SimpleList"
            CI.RootName = "ServiceContract_SimpleList"
            CI.RootDisplayName = "ServiceContract_SimpleList"

            Dim crdb As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' Count is read once, so each item is taken and re-added at most once; only
                ' unexpired items go back, which purges stale entries.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' The first match wins, so items with the latest expiry are tried first.
                For Each item In (From p In CacheItemList Order By p.ExpiryDateTime Descending)
                    ' A truncated item holds only its first MaxRows rows, so it can serve only an
                    ' identical filter set.
                    If item.IsMaxRows = True Then
                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse
                            Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID) OrElse
                            Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse
                            Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) OrElse
                            Not GeneralHelpers.ExactMatch(item.IsNotQuarantine, IsNotQuarantine) OrElse
                            Not GeneralHelpers.ExactMatch(item.IsNotRepatriation, IsNotRepatriation) OrElse
                            Not GeneralHelpers.ExactMatch(item.IsConfirmed, IsConfirmed) Then
                            ' Truncated items that do not match exactly skip the broader test
                            ' below.
                            Continue For
                        Else
                            CI = item
                            Exit For
                        End If
                    End If
                    ' An item matches when each of its filters is unset (Nothing or False) or
                    ' equals the request. For example, an item cached with only ClientID 5 serves
                    ' ClientID 5 with AssetTypeID 3, and ApplyLinq narrows it later.
                    If (item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso
                        (item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
                        (item.ServiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceTypeID, ServiceTypeID)) AndAlso
                        (item.ConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) AndAlso
                        (item.IsActive = False OrElse item.IsActive = IsActive) AndAlso
                        (item.IsNotQuarantine = False OrElse item.IsNotQuarantine = IsNotQuarantine) AndAlso
                        (item.IsNotRepatriation = False OrElse item.IsNotRepatriation = IsNotRepatriation) AndAlso
                        (item.IsConfirmed = False OrElse item.IsConfirmed = IsConfirmed) Then
                        CI = item
                        Exit For
                    End If

                Next

                If CI.MasterData Is Nothing Then

                    ' Ticks at creation give the ID that CacheExists looks up.
                    CI.CacheItemID = DateTime.Now.Ticks
                    CI.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContract_SimpleList)
                    CI.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContract_SimpleList)
                    CI.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContract_SimpleList)

                    Dim newConn As Connection = New Connection()
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim event_id As Long = DateTime.Now.Ticks

                    CI.Parameters = CI.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open throws and ends up in the general Exception branch below.
                        If Not newConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(newConn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = newConn.Conn,
                            .CommandType = System.Data.CommandType.StoredProcedure,
                            .CommandTimeout = CI.QueryTimeout,
                            .CommandText = CI.ProcName
                        }
                        cmd.Parameters.AddRange(CI.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' With MaxRows 500 and 620 rows returned, the item is flagged and keeps
                        ' only the first 500 rows.
                        If dt.Rows.Count > CI.MaxRows Then
                            CI.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(CI.MaxRows.Value).CopyToDataTable
                        End If
                        CI.MasterData = dt

                        ' The item is added only after Fill succeeds, so a failed query leaves
                        ' nothing in the cache.
                        CacheItemList.Add(CI)

                        CI.Finalise(crdb, event_id, Nothing, Nothing, Nothing, False)

                        Exit Try

                    Catch ex As SqlException
                        ' SqlExceptions and other exceptions reach Finalise through different
                        ' argument positions.
                        CI.Finalise(crdb, event_id, Nothing, Nothing, ex, False)
                        Exit Try
                    Catch ex As Exception
                        CI.Finalise(crdb, event_id, Nothing, ex, Nothing, False)
                        Exit Try
                    Finally
                        If newConn IsNot Nothing Then newConn.CloseConn()
                        newConn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed query returns the unfiltered item without calling the max-rows
                    ' handler.
                    If Not CI.Success Then Return CI

                End If

                ' The handler fires for truncated results, whether cached or freshly queried.
                If CI.IsMaxRows = True Then
                    APSV.HandleDALIsMaxRows?.Invoke(CI)
                End If

                ' A cached match may be broader than the request, so the result is narrowed by all
                ' eight filters.
                CI = CI.ApplyLinq(ClientID, AssetTypeID, ServiceTypeID, ConsignmentClientID, IsActive, IsNotQuarantine, IsNotRepatriation, IsConfirmed)

                Return CI
            Finally
                ' This runs on every exit, including cache hits where the show callback was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace

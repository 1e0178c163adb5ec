' Serves sales-order-line rows for a dispatch load through an in-memory cache in front of a stored
' procedure, with optional asset model, asset type and dispatch-to-client criteria. API.Get
' removes expired items, then reuses the live item with the latest expiry that covers the request.
' Truncated items must match all four criteria. Complete items need a matching DispatchLoadID and
' either a matching value or Nothing for each other criterion. On a miss it loads, trims and
' caches a new item, and a successful result is returned through ApplyLinq with the three optional
' criteria.
Imports System.Collections.Concurrent
Imports System.Threading
Imports Microsoft.Data.SqlClient
Imports System.Data

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums.Constants
Imports GALROREN.Common.Enums.ColumnLookups
Imports GALROREN.Common.DAL.Enums


Namespace Silos.SalesOrderLine_ByDispatchLoadID
    Public Class API

#Region " Properties "
        ''' <summary>
        ''' Set once in the constructor and read only on a cache miss, to open the connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_ByDispatchLoadID"

        'Has the cache exists by ID?
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID, so no match and duplicate tick-based
                ' IDs both give False.
                Dim found = CacheItemList.Where(Function(item) item.CacheItemID = id)
                Return (found.Count = 1)
            End Get
        End Property
#End Region

#Region " Constructors "
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            'Assign appDBCredentials
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' The four criteria go onto the new criteria item and are compared against each cached
        ''' item below.
        ''' </summary>
        Public Function [Get](Optional AssetModelID? As Integer = Nothing, Optional AssetTypeID? As Integer = Nothing, Optional DispatchLoadID? As Integer = Nothing, Optional DispatchToClientID? As Integer = Nothing) As CacheItem
            'Create a temporary item to call the
            Dim itemCrit As New CacheItem(AssetModelID, AssetTypeID, DispatchLoadID, DispatchToClientID)
            itemCrit.ProcName = "usp_GetSalesOrderLine_ByDispatchLoadID"
            itemCrit.RootName = "SalesOrderLine_ByDispatchLoadID"
            itemCrit.RootDisplayName = "SalesOrderLine_ByDispatchLoadID"

            'Create Internal variables for logging.
            Dim ActivityLogID As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try
                'Remove any expired
                For i As Integer = 1 To CacheItemList.Count
                    Dim value As CacheItem = Nothing
                    ' The loop bound is read once, so each item present at the start is taken once
                    ' and only unexpired ones are re-added.
                    If CacheItemList.TryTake(value) AndAlso value.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(value)
                Next

                'Find the cache item.
                Dim useItem As CacheItem
                ' Stays selected, with MasterData Nothing, unless a cached item qualifies; that
                ' empty MasterData is what triggers the load.
                useItem = itemCrit

                'go through items in descending order of expiry date.
                For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    ' A truncated table may lack rows for another criteria set, so it is reused
                    ' only when all four criteria pass ExactMatch.
                    If item.IsMaxRows = True Then
                        'Max Rows values much match.
                        If Not ExactMatch(item.AssetModelID, AssetModelID) OrElse Not ExactMatch(item.AssetTypeID, AssetTypeID) OrElse Not ExactMatch(item.DispatchLoadID, DispatchLoadID) OrElse Not ExactMatch(item.DispatchToClientID, DispatchToClientID) Then
                            'Cant use this item.
                        Else
                            useItem = item
                            Exit For
                        End If
                    Else
                        'Max not reached on this item
                        If item.AssetModelID Is Nothing OrElse ExactMatch(item.AssetModelID, AssetModelID) Then
                            If item.AssetTypeID Is Nothing OrElse ExactMatch(item.AssetTypeID, AssetTypeID) Then
                                ' DispatchLoadID has no Nothing wildcard on the cached side and
                                ' must always pass ExactMatch.
                                If ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
                                    If item.DispatchToClientID Is Nothing OrElse ExactMatch(item.DispatchToClientID, DispatchToClientID) Then
                                        'Use this item.
                                        useItem = item
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                'if useItem is still new then load it.
                If useItem.MasterData Is Nothing Then

                    'Set the CacheItemID to this item just in case we save it.
                    useItem.CacheItemID = DateTime.Now.Ticks

                    'Set Timeout.
                    useItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchLoadID)
                    ' Timeout, expiry minutes and row limit all come from per-procedure settings
                    ' looked up by the same enum value.
                    useItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchLoadID)
                    useItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchLoadID)

                    'Connection to the database
                    Dim con As New DAL.Framework.Connection
                    Dim sqlcmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim StartTime As Long = DateTime.Now.Ticks

                    ' SQLParameters is read again for the command below, so the stored list and
                    ' the command's parameters are separate reads.
                    useItem.Parameters = useItem.SQLParameters

                    'open connection
                    Try
                        ' The ?.Invoke calls do nothing when no handler is assigned; the hide runs
                        ' in the outer Finally.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception so the general Catch hands it to
                        ' Finalise.
                        If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)

                        'call the db.
                        sqlcmd = New SqlCommand() With {
                                .Connection = con.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = useItem.QueryTimeout,
                                .CommandText = useItem.ProcName
                            }

                        sqlcmd.Parameters.AddRange(useItem.SQLParameters.ToArray)


                        da.SelectCommand = sqlcmd
                        DT.BeginLoadData()
                        ' Notifications and constraint checks stay suspended while Fill adds the
                        ' rows, until EndLoadData.
                        da.Fill(DT)

                        'Check row count
                        DT.EndLoadData()

                        Dim tableRecords As Integer = DT.Rows.Count

                        ' With no MaxRows value the comparison yields Nothing and nothing is
                        ' trimmed. Example: 800 rows with MaxRows 500 sets IsMaxRows and keeps the
                        ' first 500.
                        If (tableRecords > useItem.MaxRows) Then
                            'only add the max amount
                            useItem.IsMaxRows = True

                            'Resize.
                            DT = DT.AsEnumerable().Take(useItem.MaxRows.Value).CopyToDataTable()

                        End If

                        'Add to the item.
                        useItem.MasterData = DT

                        'Add this to the collection 
                        CacheItemList.Add(useItem)

                        'finalise this current request.
                        useItem.Finalise(ActivityLogID, StartTime, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        ' An exception before the Add keeps the item out of the cache;
                        ' SqlException and other exceptions reach Finalise in separate arguments.
                        useItem.Finalise(ActivityLogID, StartTime, Nothing, Nothing, sqlex, False)
                    Catch ex As Exception
                        useItem.Finalise(ActivityLogID, StartTime, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs after success or either Catch, releasing the connection and adapter
                        ' on every load.
                        If con IsNot Nothing Then con.CloseConn()
                        con.Dispose()
                        da.Dispose()
                    End Try

                    'Check success, dont log errors.
                    If Not useItem.Success Then Return useItem

                End If

                'Master should exist at this point, so check
                If useItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(useItem)
                ' DispatchLoadID is not passed because every selected item already passed
                ' ExactMatch on it. Failed loads return earlier without ApplyLinq, while cache
                ' hits go through it on each call.
                Return useItem.ApplyLinq(AssetModelID, AssetTypeID, DispatchToClientID)

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

    End Class

End Namespace

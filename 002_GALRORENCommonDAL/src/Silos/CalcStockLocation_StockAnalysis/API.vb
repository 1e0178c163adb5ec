' Serves CalcStockLocation_StockAnalysis rows through an in-memory cache in front of the
' usp_GetCalcStockLocation_StockAnalysis stored procedure. Each Get call first drops expired items
' from CacheItemList. It then looks for a cached item whose data covers the requested criteria. On
' a miss it runs the procedure, truncates the result to the configured row limit and stores the
' new item. Whichever item is used, CacheItem.ApplyLinq narrows its data to the exact request and
' returns a new item, so the stored one is not changed. The list is shared by every call on one
' API instance.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient


Namespace Silos.CalcStockLocation_StockAnalysis

    Public Class API
        ''' <summary>
        ''' Supplies the server, database and login for the connection opened on each cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance: Get adds an item after each successful fill
        ''' and removes items in the expiry sweep at the start of every call.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "CalcStockLocation_StockAnalysis"

        ''' <summary>
        ''' True when exactly one cached item has this ID, so both no match and several matches give
        ''' False. IDs come from Date.Now.Ticks at fetch time.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a new item holding the rows that match every given criterion, where Nothing or
        ''' False means no restriction. On a failed fetch the request item itself comes back
        ''' unfiltered, so callers should check Success before reading MasterData.
        ''' </summary>
        Public Function [Get](
                Optional ByVal ConsignmentClientID As System.Nullable(Of Integer) = Nothing,
                Optional ByVal HasMixedStatus As Boolean = False,
                Optional ByVal LocationID As System.Nullable(Of Integer) = Nothing,
                Optional ByVal ParentStockLocationStockLocationID As System.Nullable(Of Integer) = Nothing,
                Optional ByVal StockLocationName As String = Nothing,
                Optional ByVal AssetTypeID As System.Nullable(Of Integer) = Nothing,
                Optional ByVal IsAllDestructionApproved As Boolean = False,
                Optional ByVal IsAllDispatchApproved As Boolean = False,
                Optional ByVal HasAsset As Boolean = False
         ) As CacheItem

            Dim cacheItem As New CacheItem(ConsignmentClientID, HasMixedStatus, LocationID, ParentStockLocationStockLocationID, StockLocationName, AssetTypeID, IsAllDestructionApproved, IsAllDispatchApproved, HasAsset)
            cacheItem.ProcName = "usp_GetCalcStockLocation_StockAnalysis"
            cacheItem.RootName = "CalcStockLocation_StockAnalysis"
            cacheItem.RootDisplayName = "CalcStockLocation_StockAnalysis"
            Dim requestCategory As String = Nothing
            ' Recorded on every call, hit or miss, before any cache work.
            APSV.LastActivityDateTime = Date.Now()
            Try

                'remove expired item from cache
                Dim expiryCheckDateTime As Date = Date.Now()
                ' The loop bound is read once, so each item present at the start is taken once and
                ' put back only if its expiry is still in the future. With the default queue
                ' order, a re-added item goes to the back and is not taken again in this pass.
                ' Example: three items with one expired leave two.
                For takeIndex As Integer = 1 To Me.CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' TryTake fails when another call has already emptied the list, which ends the
                    ' sweep early.
                    If Not Me.CacheItemList.TryTake(item) Then Exit For
                    If item.ExpiryDateTime > expiryCheckDateTime Then Me.CacheItemList.Add(item)
                Next

                'try to find data in cache
                For Each item In Me.CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A truncated item lacks the rows beyond MaxRows, so it can serve only the
                    ' criteria it was fetched with: all nine must pass ExactMatch against the
                    ' request.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HasMixedStatus, HasMixedStatus) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ParentStockLocationStockLocationID, ParentStockLocationStockLocationID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.IsAllDestructionApproved, IsAllDestructionApproved) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.IsAllDispatchApproved, IsAllDispatchApproved) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HasAsset, HasAsset) Then Continue For

                        cacheItem = item
                        Exit For
                    Else
                        ' A complete item holds every row for its own criteria, so it can serve
                        ' any narrower request. A criterion the item left empty (Nothing or False)
                        ' is a wildcard, while one it set must equal the request. Example: an item
                        ' fetched with LocationID 5 serves LocationID 5 with AssetTypeID 3,
                        ' because ApplyLinq then filters by asset type, but it does not serve a
                        ' request with LocationID Nothing.
                        If item.ConsignmentClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                        ' For a Boolean only True narrows the stored data, so an item fetched with
                        ' False serves both True and False requests.
                        If item.HasMixedStatus AndAlso item.HasMixedStatus <> HasMixedStatus Then Continue For
                        If item.LocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For
                        If item.ParentStockLocationStockLocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ParentStockLocationStockLocationID, ParentStockLocationStockLocationID) Then Continue For
                        If item.StockLocationName IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                        If item.AssetTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                        If item.IsAllDestructionApproved AndAlso item.IsAllDestructionApproved <> IsAllDestructionApproved Then Continue For
                        If item.IsAllDispatchApproved AndAlso item.IsAllDispatchApproved <> IsAllDispatchApproved Then Continue For
                        If item.HasAsset AndAlso item.HasAsset <> HasAsset Then Continue For

                        cacheItem = item
                        Exit For
                    End If
                Next

                'if cache item not found, call the DAL
                If cacheItem.MasterData Is Nothing Then
                    ' Reached when no cached item matched and the request item's MasterData is
                    ' still unset. This ticks-based ID is the value CacheExists looks up.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are read per procedure from the data layer
                    ' settings on each fetch.
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCalcStockLocation_StockAnalysis)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCalcStockLocation_StockAnalysis)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCalcStockLocation_StockAnalysis)
                    Dim dbConnection As New GALROREN.Common.DAL.Framework.Connection
                    Dim sqlCommand As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim connectionCategory As Long = Date.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters
                    Try
                        ' Shown only on a miss, but hidden in the outer Finally on every path.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A connection failure is turned into an exception so it reaches the same
                        ' Finalise handling as other errors.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                        sqlCommand = New SqlCommand
                        sqlCommand.Connection = dbConnection.Conn
                        sqlCommand.CommandType = CommandType.StoredProcedure
                        sqlCommand.CommandTimeout = cacheItem.QueryTimeout
                        sqlCommand.CommandText = cacheItem.ProcName
                        ' SQLParameters builds fresh parameter objects on each read, so the list
                        ' kept in Parameters and the ones attached to this command are different
                        ' instances; a SqlParameter cannot belong to two collections.
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        dataAdapter.SelectCommand = sqlCommand
                        ' BeginLoadData suspends constraint checks and index upkeep while Fill
                        ' loads the rows.
                        dt.BeginLoadData()
                        dataAdapter.Fill(dt)
                        dt.EndLoadData()
                        ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are
                        ' kept and the item is marked truncated, which later limits cache matching
                        ' to exact criteria.
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If
                        cacheItem.MasterData = dt
                        ' Only a fill that got this far is cached; any exception skips this line.
                        Me.CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(requestCategory, connectionCategory, Nothing, Nothing, Nothing, False)

                    Catch sex As SqlException
                        ' SqlException and other exceptions go to separate Finalise arguments, and
                        ' the item is not cached.
                        cacheItem.Finalise(requestCategory, connectionCategory, Nothing, Nothing, sex, False)

                    Catch ex As Exception
                        cacheItem.Finalise(requestCategory, connectionCategory, Nothing, ex, Nothing, False)

                    Finally
                        ' Runs after success or failure, so the connection is released on every
                        ' miss.
                        If Not dbConnection Is Nothing Then dbConnection.CloseConn()
                        dbConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try
                    ' A failed fetch returns the unfiltered request item and skips ApplyLinq.
                    If Not cacheItem.Success Then Return cacheItem
                End If

                'if necessary filter and sort the data in cache item
                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                Dim itemFiltered As CacheItem
                ' ApplyLinq gives the result its own table, so filtering for this request never
                ' alters the cached item's MasterData. A truncated item has already been passed to
                ' HandleDALIsMaxRows by this point.
                itemFiltered = cacheItem.ApplyLinq(ConsignmentClientID, HasMixedStatus, LocationID, ParentStockLocationStockLocationID, StockLocationName, AssetTypeID, IsAllDestructionApproved, IsAllDispatchApproved, HasAsset)
                Return itemFiltered
            Finally
                ' Runs on every return, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace

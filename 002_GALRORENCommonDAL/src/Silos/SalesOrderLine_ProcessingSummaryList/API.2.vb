Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ProcessingSummaryList

''' <summary>
''' Caches stored-procedure results per filter combination in this instance's collection. Callers
''' get filtered copies; the cached tables themselves are never filtered.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Only entries whose fetch succeeded are added, each holding the capped but unfiltered table.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ProcessingSummaryList"
    
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this id. Ids are tick counts taken when an
            ' entry is fetched.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every filter is optional, and Nothing means "not filtered". A successful call returns a new
    ''' item narrowed by AssetModelID and AssetTypeID. A failed fetch returns the unfiltered search
    ''' item with Success False.
    ''' </summary>
    Public Function [Get]( _
        Optional ByVal DateFrom As System.Nullable(Of System.DateTime) = Nothing, _
        Optional ByVal DateTo As System.Nullable(Of System.DateTime) = Nothing, _
        Optional ByVal AssetModelID As System.Nullable(Of System.Int32) = Nothing, _
        Optional ByVal AssetTypeID As System.Nullable(Of System.Int32) = Nothing, _
        Optional ByVal ConsignmentClientID As System.Nullable(Of System.Int32) = Nothing, _
        Optional ByVal ServiceContractID As System.Nullable(Of System.Int32) = Nothing, _
        Optional ByVal ServiceTypeID As System.Nullable(Of System.Int32) = Nothing, _
        Optional ByVal ExecuteSynchronous As Boolean = False _
                                    ) As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.CacheItem

        Dim SearchCacheItem As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.CacheItem = Nothing
        
        ' Built up front so that on a cache miss it becomes the new entry. Its MasterData stays
        ' Nothing until filled, which is how a miss is detected below.
        SearchCacheItem = New Silos.SalesOrderLine_ProcessingSummaryList.CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)
        
        SearchCacheItem.ProcName = "usp_GetSalesOrderLine_ProcessingSummaryList"
        SearchCacheItem.RootName = "SalesOrderLine_ProcessingSummaryList"
        SearchCacheItem.RootDisplayName = "SalesOrderLine_ProcessingSummaryList"

        Dim ErrorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try
            ' Expired entries are dropped before the lookup so they cannot be matched. Expiry is
            ' compared against local time.
            For Each CacheItemToRemove In CacheItemList.Where(Function(item As CacheItem) item.ExpiryDateTime <= DateTime.Now)
                CacheItemList.TryTake(CacheItemToRemove)
            Next

            ' Newest expiry first, so when several entries qualify the most recently fetched one
            ' is reused.
            For Each LCacheItem As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
                ' A truncated entry only serves the same value, because rows for other values may
                ' have been cut. A full entry with Nothing for this key holds all values and can
                ' serve any request. A full entry with a value must match it.
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.AssetModelID, AssetModelID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.AssetModelID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.AssetModelID, AssetModelID) Then
                            Continue For
                        End If
                    End If
                End If
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.AssetTypeID, AssetTypeID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.AssetTypeID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.AssetTypeID, AssetTypeID) Then
                            Continue For
                        End If
                    End If
                End If
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.ConsignmentClientID, ConsignmentClientID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.ConsignmentClientID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.ConsignmentClientID, ConsignmentClientID) Then
                            Continue For
                        End If
                    End If
                End If
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.ServiceContractID, ServiceContractID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.ServiceContractID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.ServiceContractID, ServiceContractID) Then
                            Continue For
                        End If
                    End If
                End If
                If LCacheItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(LCacheItem.ServiceTypeID, ServiceTypeID) Then
                        Continue For
                    End If
                Else
                    If LCacheItem.ServiceTypeID IsNot Nothing Then
                        If Not GeneralHelpers.ExactMatch(LCacheItem.ServiceTypeID, ServiceTypeID) Then
                            Continue For
                        End If
                    End If
                End If
                ' The first entry passing all five key checks replaces the prebuilt search item.
                ' DateFrom and DateTo take no part in the match.
                SearchCacheItem = LCacheItem
                Exit For
            Next

            ' MasterData is Nothing only when no cached entry was taken.
            If SearchCacheItem.MasterData Is Nothing Then

                ' This tick count is the id that CacheExists looks up.
                SearchCacheItem.CacheItemID = DateTime.Now.Ticks

                ' The same key is used for the timeout, the expiry and the row cap.
                SearchCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(19576)
                SearchCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(19576)
                SearchCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(19576)

                Dim SQLConnection As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
                Dim SQLCmd As SqlCommand
                Dim SQLAdapter As New SqlDataAdapter
                Dim SQLDataTable As New DataTable()
                Dim ExecutionId As Long = DateTime.Now.Ticks

                SearchCacheItem.Parameters = SearchCacheItem.SQLParameters

                Try
                    ' The hourglass is shown only on a miss. The outer Finally hides it on every
                    ' path.
                    APSV.ShowDALHourGlass?.Invoke

                    ' OpenConn reports failure by returning False, so it is turned into an
                    ' exception and finalised by the general catch.
                    If Not SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(SQLConnection.ConnectionError)
                    End If

                    SQLCmd = New SqlCommand With {
                        .Connection = SQLConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = SearchCacheItem.QueryTimeout,
                        .CommandText = SearchCacheItem.ProcName
                    }

                    ' SQLParameters builds fresh objects on each read. A SqlParameter can belong
                    ' to only one command's collection, so these are separate from the list stored
                    ' in Parameters.
                    SQLCmd.Parameters.AddRange(SearchCacheItem.SQLParameters.ToArray)
                    SQLAdapter.SelectCommand = SQLCmd

                    ' Load mode suspends notifications and constraint checks during the fill.
                    ' EndLoadData re-checks them, and a ConstraintException lands in the general
                    ' catch.
                    SQLDataTable.BeginLoadData()
                    SQLAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()

                    Dim RowCount = SQLDataTable.Rows.Count
                    ' A MaxRows of Nothing means no cap. For example, with MaxRows 500 and 730
                    ' rows returned, the first 500 are kept and IsMaxRows is set. Exactly 500 rows
                    ' is not flagged.
                    If SearchCacheItem.MaxRows IsNot Nothing Then
                        If RowCount > SearchCacheItem.MaxRows Then
                            SearchCacheItem.IsMaxRows = True
                            SQLDataTable = SQLDataTable.AsEnumerable.Take(SearchCacheItem.MaxRows.Value).CopyToDataTable
                        End If
                    End If

                    SearchCacheItem.MasterData = SQLDataTable
                    ' Added only after the fill and the cap have succeeded, so a failed fetch is
                    ' never cached.
                    CacheItemList.Add(SearchCacheItem)

                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId)

                Catch ex As SqlException
                    ' SqlException must be caught before Exception, since it derives from it. It
                    ' goes to a separate argument of Finalise.
                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId, , , ex)
                Catch ex As Exception
                    SearchCacheItem.Finalise(ErrorMessage, ExecutionId, , ex)
                Finally
                    If SQLConnection IsNot Nothing Then SQLConnection.CloseConn()
                    SQLConnection.Dispose()
                    SQLAdapter.Dispose()
                End Try

                ' The failed item goes back unfiltered. It is not cached, and the max-rows handler
                ' is not called.
                If Not SearchCacheItem.Success Then
                    Return SearchCacheItem
                End If

            End If

            ' Runs on cache hits as well, whenever the entry being served was truncated.
            If SearchCacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(SearchCacheItem)

            End If

            ' Only the asset model and asset type are re-filtered here. The returned item is a new
            ' object, so callers cannot alter the cached table through it.
            Return SearchCacheItem.ApplyLinq(AssetModelID, AssetTypeID)

        Finally
            ' Called on every path, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class

End Namespace

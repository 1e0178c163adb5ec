' Loads the asset storage summary list from a stored procedure, caches it, and hands out filtered
' copies. API.Get builds a request item, prunes expired entries from its CacheItemList, reuses a
' cached result whose inputs fit, and otherwise runs the procedure, caps the row count and caches
' the result. A successful answer then passes through CacheItem.ApplyLinq, which filters by asset
' model and type in memory, so one unfiltered load can serve many narrower requests. Fields names
' the result columns that filtering reads.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.AssetStorage_SummaryList
Public Class CacheExpiry

End Class
''' <summary>
''' Each instance keeps its own cache and uses the credentials given at construction for every
''' database call.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Shared by every Get call on this instance; BlockingCollection lets concurrent calls take and
    ''' add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetStorage_SummaryList"
    ''' <summary>
    ''' True only when exactly one cached item has this id, so a missing id and a duplicated id both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional FromDate As Nullable(Of Date) = Nothing,
                         Optional ToDate As Nullable(Of Date) = Nothing,
                         Optional AssetModelID As Nullable(Of Integer) = Nothing,
                         Optional AssetTypeID As Nullable(Of Integer) = Nothing,
                         Optional ConsignmentClientID As Nullable(Of Integer) = Nothing) As CacheItem

        ' Starts out as the request; on a cache hit it is replaced by the cached item, and
        ' otherwise it becomes the newly loaded entry.
        Dim item As New CacheItem(FromDate:=FromDate, ToDate:=ToDate, AssetModelID:=AssetModelID, AssetTypeID:=AssetTypeID, ConsignmentClientID:=ConsignmentClientID)
        item.ProcName = "usp_GetAssetStorage_SummaryList"
        item.RootName = "AssetStorage_SummaryList"
        item.RootDisplayName = "AssetStorage_SummaryList"

        Dim errorMessage As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        ' The prune loop runs once per item counted at its start and takes each item off, putting
        ' back only those whose ExpiryDateTime is still ahead of now. TryTake returns False
        ' instead of blocking if another call has already emptied the collection.
        Try
            'Remove expired items
            For i As Integer = 1 To CacheItemList.Count
                Dim c As CacheItem = Nothing
                If CacheItemList.TryTake(c) AndAlso c.ExpiryDateTime > Date.Now Then CacheItemList.Add(c)
            Next
            'Look for a candidate to use from the cache
            For Each c In CacheItemList.OrderByDescending(Function(it) it.ExpiryDateTime)
                ' Candidates are tried latest expiry first, so the freshest match wins. A
                ' truncated result lacks the rows beyond MaxRows, so it may serve only an
                ' identical request; filtering it for another model or type could miss rows.
                If c.IsMaxRows Then
                    If ExactMatch(c.FromDate, FromDate) AndAlso
                        ExactMatch(c.ToDate, ToDate) AndAlso
                        ExactMatch(c.AssetModelID, AssetModelID) AndAlso
                        ExactMatch(c.AssetTypeID, AssetTypeID) AndAlso
                        ExactMatch(c.ConsignmentClientID, ConsignmentClientID) Then
                        item = c
                        Exit For
                    End If
                Else
                    ' A complete result loaded with no model or type filter holds every model and
                    ' type, so it can serve a narrower request that ApplyLinq then filters.
                    ' Example: a cache entry with AssetModelID Nothing serves a request for
                    ' AssetModelID 7 with the same dates and client, but an entry loaded for 7
                    ' does not serve a request for 8.
                    If ExactMatch(c.FromDate, FromDate) AndAlso
                        ExactMatch(c.ToDate, ToDate) AndAlso
                        If(c.AssetModelID Is Nothing, True, ExactMatch(c.AssetModelID, AssetModelID)) AndAlso
                        If(c.AssetTypeID Is Nothing, True, ExactMatch(c.AssetTypeID, AssetTypeID)) AndAlso
                        ExactMatch(c.ConsignmentClientID, ConsignmentClientID) Then
                        item = c
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only on a miss, because items enter the cache after
            ' their table is set; the current tick count becomes the new entry's id.
            If item.MasterData Is Nothing Then
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStorage_SummaryList)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStorage_SummaryList)
                item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStorage_SummaryList)
                Dim connection As New Connection
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim id = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception, so the general handler below
                    ' passes it to Finalise.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    Dim sqlCommand = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                    ' SQLParameters is rebuilt on every read, so the command gets a list separate
                    ' from the one stored in item.Parameters.
                    sqlCommand.Parameters.AddRange(item.SQLParameters.ToArray)

                    da.SelectCommand = sqlCommand
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads the rows; EndLoadData restores them.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim RowCount = dt.Rows.Count
                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are kept
                    ' and IsMaxRows is set, which later limits this entry to exact-match reuse.
                    If RowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                    End If
                    item.MasterData = dt
                    ' Finalise runs on the same instance that is already in the cache, so anything
                    ' it sets is visible to later lookups.
                    CacheItemList.Add(item)
                    item.Finalise(errorMessage, id, Nothing, Nothing, Nothing, False)
                Catch exSql As SqlClient.SqlException
                    item.Finalise(errorMessage, id, Nothing, Nothing, exSql, False)
                Catch ex As Exception
                    item.Finalise(errorMessage, id, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike: the connection is closed and disposed,
                    ' and the adapter is disposed.
                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()
                    da.Dispose()
                End Try
                ' On failure the request item itself is returned, without filtering.
                If Not item.Success Then
                    Return item
                End If
            End If

            ' Raised for truncated results from both the cache and the database, so the handler
            ' sees every capped answer.
            If item.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' The caller receives a new item from ApplyLinq, never the cached instance, so changes
            ' to the returned table leave the cache untouched.
            Return item.ApplyLinq(AssetModelID:=AssetModelID, AssetTypeID:=AssetTypeID)
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown and
            ' early failure returns.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
''' <summary>
''' Cache entry for the summary list: it holds the five request inputs, builds the procedure
''' parameters from them and derives filtered copies of its rows.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property FromDate() As Nullable(Of Date)
    Public Property ToDate() As Nullable(Of Date)
    Public Property AssetModelID() As Nullable(Of Integer)
    Public Property AssetTypeID() As Nullable(Of Integer)
    Public Property ConsignmentClientID() As Nullable(Of Integer)

    ''' <summary>
    ''' Rebuilt on every read from the current property values, in the same order each time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                                                  ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate),
                                                  ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                                                  ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                                                  ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)}
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim linqPrameters As New List(Of SqlClient.SqlParameter)
            linqPrameters.AddRange(SQLParameters)
            Return linqPrameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(FromDate As Nullable(Of Date), ToDate As Nullable(Of Date), AssetModelID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer))
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.AssetModelID = AssetModelID
        Me.AssetTypeID = AssetTypeID
        Me.ConsignmentClientID = ConsignmentClientID
    End Sub

    ''' <summary>
    ''' Returns a new item narrowed to the given model and type, keeping this item's dates, client
    ''' and metadata; an argument of Nothing keeps all rows for that field. Only these two fields
    ''' are filtered here, which is why Get reuses a cached item only for requests that differ in
    ''' them.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer)) As CacheItem
        Dim item As New CacheItem(FromDate, ToDate, Me.AssetModelID, Me.AssetTypeID, ConsignmentClientID)
        'Apply any filters here
        item.AssetModelID = AssetModelID
        item.AssetTypeID = AssetTypeID
        'Additional Info
        item.CacheItemID = CacheItemID
        item.CacheExpiryMins = CacheExpiryMins
        item.ExpiryDateTime = ExpiryDateTime
        item.ProcName = ProcName
        item.RootName = RootName
        item.RootDisplayName = RootDisplayName
        item.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredData As IEnumerable(Of DataRow)
            ' Each filter that is set must equal the row's column value, so rows holding null in
            ' that column drop out once that filter is set.
            Try
                'Apply any filters here
                filteredData = (From row In MasterData.AsEnumerable
                               Where (If(item.AssetModelID IsNot Nothing, row.Field(Of Integer?)(Fields.ASSETMODELID) = item.AssetModelID, True)) AndAlso (If(item.AssetTypeID IsNot Nothing, row.Field(Of Integer?)(Fields.ASSETTYPEID) = item.AssetTypeID, True))
                               Select row).ToList()
            Catch ex As Exception
                ' The original error is kept as the inner exception under the summary list's name.
                Throw New Exception("Linq filtering exception for AssetStorage_SummaryList", ex)
            End Try
            ' When nothing matches, Clone gives the same columns with no rows, since
            ' CopyToDataTable fails on an empty sequence.
            If filteredData IsNot Nothing AndAlso filteredData.Count > 0 Then
                item.MasterData = filteredData.CopyToDataTable
            Else
                item.MasterData = MasterData.Clone
            End If
        Else
            ' Copy brings both schema and rows, so the result stays independent of the cached
            ' table.
            item.MasterData = MasterData.Copy
        End If

        Return item
    End Function

End Class
''' <summary>
''' Column names of the summary result; the filter reads ASSETMODELID and ASSETTYPEID.
''' </summary>
Public Module Fields
    Public ASSETMODELID As String = "ASSETMODELID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    Public TOTALSTORAGEDAYCOUNT As String = "TOTALSTORAGEDAYCOUNT"
    Public CRITICALFAILURECATEGORYNAME As String = "CRITICALFAILURECATEGORYNAME"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
End Module
End Namespace

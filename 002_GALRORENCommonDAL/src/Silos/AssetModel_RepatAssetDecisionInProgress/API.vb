' Serves the rows of one stored procedure from an in-process cache keyed by the AssetTypeID and
' ClientID arguments. Get first drops expired entries and then looks for a cached entry with the
' same arguments, trying the latest expiry first. Only when nothing matches does it run the
' procedure, using the timeout, expiry and row cap that APSV.DataLayer gives for that procedure,
' and add the result to CacheItemList. The cached instance itself is returned, so callers share
' its MasterData with the cache.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetModel_RepatAssetDecisionInProgress
Public Class API
    ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Every Get call on this instance uses this collection. BlockingCollection lets the
    ''' take-and-re-add sweep and later Adds run from several threads.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetModel_RepatAssetDecisionInProgress"


    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID. Zero entries or several
            ' entries both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As CacheItem

        ' Starts as an empty item that holds the request arguments. It is either replaced by a
        ' cache hit or filled from the database below.
        Dim cacheItemMatch As New CacheItem(AssetTypeID, ClientID)
        With cacheItemMatch
            .ProcName = "usp_GetAssetModel_RepatAssetDecisionInProgress"
            .RootName = "AssetModel_RepatAssetDecisionInProgress"
            .RootDisplayName = "AssetModel_RepatAssetDecisionInProgress"
        End With

        Dim Message As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            'remove expired items from cache
            For i As Integer = 1 To CacheItemList.Count
                ' Count is read once when the loop starts, so each entry present then is taken
                ' once. Unexpired entries are added back and expired ones are not, so 5 entries
                ' with 2 expired leave 3. A failed TryTake just moves to the next pass.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) Then
                    If taken.ExpiryDateTime <= Date.Now Then Continue For
                    CacheItemList.Add(taken)
                End If
            Next

            'look for potential cache match (MOST RECENT FIRST)
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                ' Both branches need both arguments to equal the entry's. A capped entry must not
                ' answer any other query, because rows past the cap were never loaded.
                If item.IsMaxRows Then
                    'ensure every item matches the original query otherwise we may be getting a subset of itself
                    If Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                        Continue For
                    End If
                    If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        Continue For
                    End If
                    cacheItemMatch = item
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then

                            cacheItemMatch = item
                            Exit For

                        End If

                    End If
                End If

            Next


            'if cache does not exist then make call to db to get master data
            If cacheItemMatch.MasterData Is Nothing Then
                ' The tick count at creation becomes the ID that CacheExists looks up.
                cacheItemMatch.CacheItemID = Date.Now.Ticks

                ' Timeout, expiry minutes and row cap are looked up per procedure and set before
                ' the query runs.
                cacheItemMatch.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_RepatAssetDecisionInProgress)
                cacheItemMatch.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_RepatAssetDecisionInProgress)
                cacheItemMatch.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_RepatAssetDecisionInProgress)
                'cache not found in memory so we need to build it

                Dim DBConn As New Connection
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim dbCommand As SqlCommand
                Dim SQLStart As Long = Date.Now.Ticks
                ' Each read of SQLParameters builds new SqlParameter objects, so the list kept on
                ' the item is not the one attached to the command below.
                cacheItemMatch.Parameters = cacheItemMatch.SQLParameters

                Try
                    ' The indicator is shown only on the database path. The outer Finally hides it
                    ' on every path, cache hits included.
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as an exception, so it reaches the general Catch and
                    ' is recorded by Finalise.
                    If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DBConn.ConnectionError)
                    End If

                    'create an instance of a command object and populate it with params
                    dbCommand = New SqlCommand With {
                                    .Connection = DBConn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = cacheItemMatch.QueryTimeout,
                                    .CommandText = cacheItemMatch.ProcName
                                }
                    dbCommand.Parameters.AddRange(cacheItemMatch.SQLParameters.ToArray)
                    da.SelectCommand = dbCommand
                    'create new profile
                    dt.BeginLoadData()
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows, and EndLoadData turns them back on.
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim returnedRowCount As Integer = dt.Rows.Count
                    ' MaxRows is nullable. When it is Nothing the comparison is Nothing and the
                    ' branch is skipped. Example: a cap of 500 with 620 rows returned sets
                    ' IsMaxRows and keeps the first 500 rows.
                    If returnedRowCount > cacheItemMatch.MaxRows Then
                        cacheItemMatch.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItemMatch.MaxRows.Value).CopyToDataTable
                    End If

                    'add new data to master cache
                    cacheItemMatch.MasterData = dt

                    'Add item to local cache
                    CacheItemList.Add(cacheItemMatch)

                    'finally
                    cacheItemMatch.Finalise(Message, SQLStart)
                Catch ex1 As SqlException
                    ' A failure before the Add leaves the entry out of the cache. SqlException and
                    ' other exceptions go to different Finalise arguments.
                    cacheItemMatch.Finalise(Message, SQLStart, Nothing, Nothing, ex1)
                Catch ex As Exception
                    cacheItemMatch.Finalise(Message, SQLStart, Nothing, ex)
                Finally
                    ' The connection and the adapter are released whether or not the query
                    ' succeeded.
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                    da.Dispose()
                End Try
                ' A failed build returns at once, so the max-rows hook is skipped.
                If Not cacheItemMatch.Success Then
                    Return cacheItemMatch
                End If
            End If
            If cacheItemMatch.IsMaxRows Then
                ' Runs for capped results whether they are fresh or cached, so the caller is told
                ' each time truncated data is served.
                APSV.HandleDALIsMaxRows?.Invoke(cacheItemMatch)
            End If
            Return cacheItemMatch

        Finally
            ' Runs on every exit, including early returns and exceptions.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace

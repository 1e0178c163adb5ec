' Serves the asset model simple list from an in-process cache and runs the stored procedure only
' when no cached entry can cover the request. An uncapped entry covers a request when its own
' filters are equal to it or broader. The returned item always comes from ApplyLinq, which filters
' the cached rows down to the requested AssetModelID, AssetTypeID and IsActive. Capped entries are
' reused only for identical arguments. APSV hooks show and hide a busy indicator and report capped
' results.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.AssetModel_SimpleList
Public Class API
    ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetModel_SimpleList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional IsActive As Boolean = False) As CacheItem

        Dim cacheItemMatch As New CacheItem(AssetModelID, AssetTypeID, IsActive)
        With cacheItemMatch
            .ProcName = "usp_GetAssetModel_SimpleList"
            .RootName = "AssetModel_SimpleList"
            .RootDisplayName = "AssetModel_SimpleList"
        End With

        Dim Message As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            'remove expired items from cache
            Dim takenItem As CacheItem = Nothing
            ' Count is fixed when the loop starts, so each entry present then is taken once. Live
            ' entries are added back at the end and expired ones are dropped. If TryTake finds
            ' nothing, the sweep stops early.
            For i As Integer = 1 To CacheItemList.Count
                If Not CacheItemList.TryTake(takenItem) Then Exit For
                If takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            'look for potential cache match (MOST RECENT FIRST)
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                ' Example: an entry capped at 500 rows for AssetTypeID Nothing cannot answer a
                ' request for AssetTypeID 3, because type-3 rows past the cap were never loaded.
                If item.IsMaxRows Then
                    'ensure every item matches the original query otherwise we may be getting a subset of itself
                    If Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                        Continue For
                    End If
                    If Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                        Continue For
                    End If
                    If Not GeneralHelpers.ExactMatch(item.IsActive, New Boolean?(IsActive)) Then
                        Continue For
                    End If
                    cacheItemMatch = item
                    Exit For
                Else
                    ' An uncapped entry with Nothing for a filter holds rows for every value of
                    ' it, so it can serve any requested value. ApplyLinq narrows the rows
                    ' afterwards.
                    If item.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
                        If item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                            'handle bit less than to find exact match OR BOTH
                            If Not item.IsActive OrElse item.IsActive = IsActive Then
                                ' An entry with IsActive False holds both active and inactive rows
                                ' and serves either request, while a True entry serves only True.
                                ' Example: a cached entry (Nothing, 3, False) serves a request (7,
                                ' 3, True).
                                cacheItemMatch = item
                                Exit For
                            End If

                        End If
                    End If

                End If

            Next


            'if cache does not exist then make call to db to get master data
            If cacheItemMatch.MasterData Is Nothing Then
                ' The tick count at creation becomes the ID that CacheExists checks.
                cacheItemMatch.CacheItemID = Date.Now.Ticks

                cacheItemMatch.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_SimpleList)
                cacheItemMatch.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_SimpleList)
                cacheItemMatch.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_SimpleList)
                'cache not found in memory so we need to build it

                Dim DBConn As New Connection
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim dbCommand As SqlCommand
                Dim SQLStart As Long = Date.Now.Ticks
                ' SQLParameters builds new parameter objects on each read, so this stored list and
                ' the command's parameters are separate instances.
                cacheItemMatch.Parameters = cacheItemMatch.SQLParameters

                Try
                    ' The indicator is shown only when the database is queried. The outer Finally
                    ' hides it on every path.
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open is raised as an exception so that the general Catch
                        ' records it through Finalise.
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
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim returnedRowCount As Integer = dt.Rows.Count
                    ' MaxRows is nullable, and Nothing skips this branch. Example: a cap of 500
                    ' with 620 rows returned flags IsMaxRows and keeps the first 500 rows.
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
                    ' Any failure before the Add keeps the entry out of the cache. The
                    ' SqlException goes to its own Finalise argument.
                    cacheItemMatch.Finalise(Message, SQLStart, Nothing, Nothing, ex1)
                Catch ex As Exception
                    cacheItemMatch.Finalise(Message, SQLStart, Nothing, ex)
                Finally
                    ' The connection and the adapter are released on success and on failure alike.
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                    da.Dispose()
                End Try
                ' A failed build is returned unfiltered, without the max-rows hook.
                If Not cacheItemMatch.Success Then
                    Return cacheItemMatch
                End If
            End If
            ' Capped results, whether fresh or cached, are reported before filtering. The
            ' request's own arguments, not the matched entry's, then go to ApplyLinq, so a broader
            ' entry is cut down to what was asked.
            If cacheItemMatch.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItemMatch)
            End If
            'return a cloned copy of item so master cache can not be intentionally or unintentionally contaminated
            Return cacheItemMatch.ApplyLinq(AssetModelID, AssetTypeID, IsActive)

        Finally
            ' Runs on every exit, including returns from inside the Try and exceptions.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

' Serves model-group simple lists from an in-memory cache and queries the database only when no
' cached result fits. Get first drops expired items, then scans the rest from latest expiry down
' for one whose filters match the request. On a miss it runs usp_GetModelGroup_SimpleList with the
' stored credentials, trims rows past the configured maximum and caches the successful result.
' Successful results, whether hits or fresh loads, pass through ApplyLinq with the requested
' IsActive. The hourglass hide callback runs on every exit.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Namespace Silos.ModelGroup_SimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cache of results for this API instance; Get rebuilds it by taking items out and re-adding
    ''' the live ones rather than removing in place.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of ModelGroup_SimpleList.CacheItem)
    Friend Property CacheName As String = "ModelGroup_SimpleList"
    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' IsActive is a plain Boolean whose Nothing default is False, so unlike the nullable IDs it
    ''' cannot be left unset.
    ''' </summary>
    Public Function [Get](
        Optional ByVal AssetModelID As Integer? = Nothing,
        Optional ByVal AssetTypeID As Integer? = Nothing,
        Optional ByVal ConsignmentClientID As Integer? = Nothing,
        Optional ByVal IsActive As Boolean = Nothing,
        Optional ByVal OwnerClientID As Integer? = Nothing,
        Optional ByVal ServiceContractID As Integer? = Nothing,
        Optional ByVal WorkflowTypeID As Integer? = Nothing
    ) As ModelGroup_SimpleList.CacheItem

        Dim response As ModelGroup_SimpleList.CacheItem = New ModelGroup_SimpleList.CacheItem(AssetModelID, AssetTypeID, ConsignmentClientID, IsActive, OwnerClientID, ServiceContractID, WorkflowTypeID)
        response.ProcName = "usp_GetModelGroup_SimpleList"
        response.RootName = "ModelGroup_SimpleList"
        response.RootDisplayName = "ModelGroup_SimpleList"

        Dim ErrMsg As String = Nothing

        APSV.LastActivityDateTime = System.DateTime.Now
        Try

            'Drop all which expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As ModelGroup_SimpleList.CacheItem = Nothing
                ' The loop count is read once at the start, and each item is taken and re-added
                ' only if it has not expired. Because the default queue puts re-added items at the
                ' back, each item is examined once.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Latest-expiring items are tried first, so the newest matching entry wins.
            For Each [item] In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)

                If [item].IsMaxRows Then
                    ' A truncated result lacks the rows beyond MaxRows, so it is reused only when
                    ' every filter, IsActive included, passes ExactMatch.
                    If (
                                ExactMatch([item].AssetModelID, AssetModelID) AndAlso
                                ExactMatch([item].AssetTypeID, AssetTypeID) AndAlso
                                ExactMatch([item].ConsignmentClientID, ConsignmentClientID) AndAlso
                                ExactMatch([item].IsActive, CType(IsActive, Boolean?)) AndAlso
                                ExactMatch([item].OwnerClientID, OwnerClientID) AndAlso
                                ExactMatch([item].ServiceContractID, ServiceContractID) AndAlso
                                ExactMatch([item].WorkflowTypeID, WorkflowTypeID)
                            ) Then
                        response = [item]
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' A complete result fetched with IsActive False is reused for either IsActive
                    ' value; one fetched with True serves only True requests.
                    If (
                                ExactMatch([item].AssetModelID, AssetModelID) AndAlso
                                ExactMatch([item].AssetTypeID, AssetTypeID) AndAlso
                                ExactMatch([item].ConsignmentClientID, ConsignmentClientID) AndAlso
                                ([item].IsActive = False OrElse [item].IsActive = IsActive) AndAlso
                                ExactMatch([item].OwnerClientID, OwnerClientID) AndAlso
                                ExactMatch([item].ServiceContractID, ServiceContractID) AndAlso
                                ExactMatch([item].WorkflowTypeID, WorkflowTypeID)
                            ) Then
                        response = [item]
                        Exit For
                    End If

                End If
            Next
            ' Items this method caches get MasterData set before they are added, so this branch is
            ' the miss path that loads from the database.
            If response.MasterData Is Nothing Then
                ' The creation time in ticks becomes the ID that CacheExists looks up.
                response.CacheItemID = System.DateTime.Now.Ticks
                response.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetModelGroup_SimpleList)
                response.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetModelGroup_SimpleList)
                response.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetModelGroup_SimpleList)

                Dim dbConnection = New Connection: Dim sc As Microsoft.Data.SqlClient.SqlCommand : Dim sda As New Microsoft.Data.SqlClient.SqlDataAdapter : Dim ds As New DataTable : Dim startTimeTicks As Long = System.DateTime.Now.Ticks
                response.Parameters = response.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as an ordinary Exception carrying the connection
                    ' error text, so it is handled by the general Catch below.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

                    sc = New Microsoft.Data.SqlClient.SqlCommand : sc.Connection = dbConnection.Conn : sc.CommandType = CommandType.StoredProcedure : sc.CommandTimeout = response.QueryTimeout : sc.CommandText = response.ProcName : sc.Parameters.AddRange(response.SQLParameters.ToArray)
                    sda.SelectCommand = sc
                    ds.BeginLoadData() : sda.Fill(ds) : ds.EndLoadData()
                    'Handle truncated result rowset
                    Dim returnedRows As Integer = ds.Rows.Count
                    ' Example: with MaxRows 500, 620 returned rows keep the first 500 and set
                    ' IsMaxRows; exactly 500 rows are not flagged.
                    If returnedRows > response.MaxRows Then response.IsMaxRows = True : ds = ds.AsEnumerable().Take(response.MaxRows).CopyToDataTable()

                    ' Only successful loads reach the cache; the item is added before Finalise
                    ' records the outcome.
                    response.MasterData = ds : CacheItemList.Add(response) : response.Finalise(ErrMsg, startTimeTicks, Nothing, Nothing, Nothing, False)
                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors and other errors go to separate Finalise arguments, and neither
                    ' path caches the item.
                    response.Finalise(ErrMsg, startTimeTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    response.Finalise(ErrMsg, startTimeTicks, Nothing, ex, Nothing, False)
                Finally
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose() : sda.Dispose()
                End Try
                ' A failed load is returned as it is, skipping the max-rows callback and
                ' ApplyLinq.
                If response.Success = False Then Return response
            End If

            If response.IsMaxRows = True Then APSV.HandleDALIsMaxRows?.Invoke(response)
            ' Hits and fresh loads both end by passing the requested IsActive to ApplyLinq.
            Return response.ApplyLinq(IsActive)
        Finally : APSV.HideDALHourGlass?.Invoke() : End Try
    End Function
End Class
End Namespace

' Reads, saves and deletes model group records through stored procedures, and keeps an in-memory
' cache of read results for each instance. Get first purges expired cache entries and then looks
' for a cached result that can answer the query. Only when none is found does it run the read
' procedure and cache the result, and ApplyLinq then narrows the rows to the caller's filters.
' Save and Delete run their procedures directly and return a ProcResult finalised with any error,
' and they trigger related cache expiry whether they succeed or fail. All three stamp
' APSV.LastActivityDateTime and hide the hour-glass callback on exit when it is set.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ModelGroup
''' <summary>
''' Cache entries and credentials belong to the instance, so cached reads are shared only between
''' callers that use the same API object.
''' </summary>
Public Class API
    ''' <summary>
    ''' Used to open the connection in every Get, Save and Delete call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Cache"

    ''' <summary>
    ''' A thread-safe collection of cached read results. Get removes and re-adds entries to purge
    ''' expired ones, and it adds each newly fetched result that reached the add step without an
    ''' exception.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ModelGroup"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero or duplicate matches both give
    ''' False. IDs are the Date.Now.Ticks value taken when the item was created.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Reads"

    ''' <summary>
    ''' Returns a cached or newly fetched CacheItem filtered to the request. On a failed fetch the
    ''' item comes back unfiltered and is not cached.
    ''' </summary>
    Public Shadows Function [Get](Optional ByVal AssetModelID As Integer? = Nothing, Optional ByVal ServiceContractID As Integer? = Nothing, Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal IsForeignAssetModelGroup As Boolean = False, Optional ByVal IsServiceContractModelGroup As Boolean = False, Optional ByVal IsRepatAssetModelGroup As Boolean = False, Optional ByVal IsActive As Boolean = False) As CacheItem
        ' Carries the request's filters and procedure name, and is used only when no cached item
        ' matches.
        Dim cache As New CacheItem(AssetModelID, ServiceContractID, AssetTypeID, ClientID, IsForeignAssetModelGroup, IsServiceContractModelGroup, IsRepatAssetModelGroup, IsActive) With {.ProcName = "usp_GetModelGroup", .RootName = "ModelGroup", .RootDisplayName = "ModelGroup"}
        Dim HistoryID As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            'Purge old items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop runs Count times as read at the start. Each item is taken out and put
                ' back only if its expiry is still in the future, so expired items drop out. A
                ' failed TryTake leaves item Nothing, and nothing is re-added.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'Find First Matching
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' Items are scanned latest-expiry first, so the freshest match wins. A truncated
                ' item holds only part of its result set, so it is reused only when every filter
                ' matches exactly.
                If item.IsMaxRows Then
                    If Not (GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.IsForeignAssetModelGroup, IsForeignAssetModelGroup) AndAlso GeneralHelpers.ExactMatch(item.IsServiceContractModelGroup, IsServiceContractModelGroup) AndAlso GeneralHelpers.ExactMatch(item.IsRepatAssetModelGroup, IsRepatAssetModelGroup) AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive)) Then
                        Continue For
                    End If
                    cache = item
                    Exit For
                Else
                    ' A complete item can serve a narrower query. AssetModelID must match, but
                    ' each other filter is compared only when the cached item had it set, and
                    ' ApplyLinq narrows the rows later. For example, an item cached with only
                    ' AssetModelID 5 answers a request for AssetModelID 5 and ClientID 3.
                    If GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso If(item.ServiceContractID Is Nothing, True, GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso If(item.AssetTypeID Is Nothing, True, GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso If(item.ClientID Is Nothing, True, GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso If(Not item.IsForeignAssetModelGroup, True, item.IsForeignAssetModelGroup = IsForeignAssetModelGroup) AndAlso If(Not item.IsServiceContractModelGroup, True, item.IsServiceContractModelGroup = IsServiceContractModelGroup) AndAlso If(Not item.IsRepatAssetModelGroup, True, item.IsRepatAssetModelGroup = IsRepatAssetModelGroup) AndAlso If(Not item.IsActive, True, item.IsActive = IsActive) Then
                        cache = item
                        Exit For
                    End If
                End If
            Next

            'Get New
            If cache.MasterData Is Nothing Then

                'CreateNew
                cache.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit are looked up from the data layer for this
                ' procedure at fetch time.
                cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetModelGroup)
                cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetModelGroup)
                cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetModelGroup)
                Dim cn As New Connection()
                Dim sc As SqlCommand
                Dim sda As New SqlDataAdapter
                Dim dt1 As New DataTable
                ' Used as the call-history ID passed to Finalise on every outcome.
                Dim sqlCallHistoryID As Long = Date.Now.Ticks

                'Get Data
                cache.Parameters = cache.SQLParameters
                Try
                    If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, which is caught
                    ' by the general handler below and recorded through Finalise.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                    sc = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cache.QueryTimeout, .CommandText = cache.ProcName}
                    sc.Parameters.AddRange(cache.SQLParameters.ToArray)
                    sda.SelectCommand = sc
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows, and EndLoadData restores them.
                    dt1.BeginLoadData()
                    sda.Fill(dt1)
                    dt1.EndLoadData()
                    ' With MaxRows 1000 and 1200 rows returned, IsMaxRows becomes True and only
                    ' the first 1000 rows are kept. Such an item is later reused only on an exact
                    ' filter match.
                    If (dt1.Rows.Count > cache.MaxRows) Then
                        cache.IsMaxRows = True
                        dt1 = dt1.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
                    End If
                    cache.MasterData = dt1
                    ' The item is added before Finalise, so an exception anywhere earlier in the
                    ' Try leaves the cache unchanged.
                    CacheItemList.Add(cache)
                    cache.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    'SQL Error
                    cache.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    'Other Error
                    cache.Finalise(HistoryID, sqlCallHistoryID, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on every path, so the connection and adapter are released even after an
                    ' error.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    sda.Dispose()

                End Try

                ' A failed item is returned as it stands, without ApplyLinq filtering or the
                ' max-rows callback.
                If Not cache.Success Then
                    Return cache
                End If

            End If

            If cache.IsMaxRows Then
                ' Fires for truncated results whether they were just fetched or reused from the
                ' cache.
                APSV.HandleDALIsMaxRows?.Invoke(cache)
            End If

            ' AssetModelID is not passed because every reused item already matched it. The other
            ' filters trim a broader cached result down to this request.
            Return cache.ApplyLinq(ServiceContractID, AssetTypeID, ClientID, IsForeignAssetModelGroup, IsServiceContractModelGroup, IsRepatAssetModelGroup, IsActive)
        Finally
            ' Runs on early returns and exceptions too. On a cache hit ShowDALHourGlass was never
            ' invoked, yet this Hide still runs.
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try
    End Function

#End Region

#Region "Writes"

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue holds the ModelGroupID the procedure writes back.
    ''' Errors are recorded through Finalise rather than thrown.
    ''' </summary>
    Public Shadows Function Save(ByVal AssetTypeID As Integer?, ByVal ClientID As Integer?, ByVal ModelGroupID As Integer?, ByVal ModelGroupName As String, ByVal ServiceContractID As Integer?, ByVal IsForeignAssetModelGroup As Boolean, ByVal IsRepatAssetModelGroup As Boolean, ByVal IsActive As Boolean) As ProcResult
        Dim sqlparams As New List(Of SqlParameter)
        Dim HistoryID As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            sqlparams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
            sqlparams.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ' InputOutput lets the procedure return the saved group's ID, which is read after
            ' ExecuteNonQuery.
            sqlparams.Add(ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.InputOutput, ModelGroupID))
            sqlparams.Add(ParameterHelper.CreateParameter("ModelGroupName", SqlDbType.VarChar, ParameterDirection.Input, ModelGroupName))
            sqlparams.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            sqlparams.Add(ParameterHelper.CreateParameter("IsForeignAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsForeignAssetModelGroup))
            sqlparams.Add(ParameterHelper.CreateParameter("IsRepatAssetModelGroup", SqlDbType.Bit, ParameterDirection.Input, IsRepatAssetModelGroup))
            sqlparams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            ' The ProcResult keeps the parameter list and is tagged as a SAVE for Finalise.
            Dim pr As New ProcResult With {.ProcName = "usp_SaveModelGroup", .RootName = "ModelGroup", .Parameters = sqlparams, .ProcType = Constants.Enums.ProcType.SAVE}

            If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()
            Dim cn As New Connection
            Dim sc As SqlCommand
            Dim sqlCallHistoryID As Long = Date.Now.Ticks

            Try
                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                ' The command timeout is looked up from the data layer for the save procedure.
                sc = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveModelGroup), .CommandText = pr.ProcName}
                sc.Parameters.AddRange(sqlparams.ToArray)
                sc.ExecuteNonQuery()
                '########################################################
                If sc.Parameters("@ModelGroupID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ModelGroupID")
                ' The DBNull check above ensures that a missing ID raises an exception, which is
                ' then finalised as a general error.
                pr.ReturnValue = DirectCast(sc.Parameters("@ModelGroupID").Value, Integer?)
                '########################################################
                If Not APSV.IsWeb Then
                    ' Outside web mode, a fixed code is recorded through DBWebCacheExpiry.Save
                    ' after a successful save.
                    APSV.DataLayer.DBWebCacheExpiry.Save(21466)
                End If
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                'SQL Error
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, ex, False)

            Catch ex As Exception
                'Other Error
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, ex, Nothing, False)

            Finally
                ' Related cache expiry runs in Finally, so it happens after failed saves as well
                ' as successful ones.
                CacheExpiry.ExpireSaveRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()

            End Try

            ' Callers must inspect the ProcResult for errors, because they are not rethrown.
            Return pr
        Finally
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Returns a ProcResult finalised with any error, following the same pattern as Save but
    ''' sending only ModelGroupID to the procedure.
    ''' </summary>
    Public Shadows Function Delete(ByVal ModelGroupID As Integer?, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
        Dim sqlparams As New List(Of SqlParameter)
        Dim HistoryID As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            sqlparams.Add(ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID))
            ' The ProcResult is tagged as a DELETE for Finalise.
            Dim pr As New ProcResult With {.ProcName = "usp_DeleteModelGroup", .RootName = "ModelGroup", .Parameters = sqlparams, .ProcType = Constants.Enums.ProcType.DELETE}

            If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()
            Dim cn As New Connection
            Dim sqlCallHistoryID As Long = Date.Now.Ticks

            Try
                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                ' The command timeout is looked up from the data layer for the delete procedure.
                Dim sc As New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteModelGroup), .CommandText = pr.ProcName}
                sc.Parameters.AddRange(sqlparams.ToArray)
                sc.ExecuteNonQuery()
                '########################################################
                If Not APSV.IsWeb Then
                    ' Outside web mode, a fixed code is recorded through DBWebCacheExpiry.Save
                    ' after a successful delete.
                    APSV.DataLayer.DBWebCacheExpiry.Save(21462)
                End If
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                'SQL Error
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, Nothing, ex, False)

            Catch ex As Exception
                'Other Error
                pr.Finalise(HistoryID, sqlCallHistoryID, Nothing, ex, Nothing, False)

            Finally
                ' Delete-related cache expiry runs on every outcome, before the connection is
                ' closed.
                CacheExpiry.ExpireDeleteRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()

            End Try

            ' The result is returned after the Finally block, so an error shows only in the
            ' ProcResult.
            Return pr
        Finally
            If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace

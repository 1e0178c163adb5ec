' Reads, saves and deletes asset types through stored procedures, keeping read results in a shared
' in-memory cache with expiry times. Get first evicts expired cache items, then reuses a matching
' cached table or fills a new one from the database, and finally filters it through ApplyLinq.
' Save and Delete each run one procedure and then expire related caches whether or not the call
' worked. Every database call opens its own connection from the stored credentials. Errors raised
' while talking to the database are recorded on the returned result through Finalise instead of
' being rethrown.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetType
Public Class API

#Region "Declarations"

    ''' <summary>
    ''' Supplies server, database, user name and password for every connection opened by Get, Save
    ''' and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared cache for this silo, used as an unordered bag: eviction takes items out and adds back
    ''' the ones that have not expired.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "AssetType"

#End Region

#Region "Constructor"
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Indexed Property"
    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID, so a missing ID and a
    ''' duplicated ID both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Methods"

    Public Function [Get](Optional AssetTypeID As Integer? = Nothing) As CacheItem

        Dim retVal As CacheItem
        ' Starts as a fresh item for the requested ID and is replaced if the cache search finds a
        ' usable item; a MasterData still empty after the search means a cache miss.
        Dim cacheResult As CacheItem = New CacheItem(AssetTypeID)


        cacheResult.ProcName = "usp_GetAssetType"
        cacheResult.RootName = "AssetType"
        cacheResult.RootDisplayName = "AssetType"

        ' Stays Nothing and is passed unchanged to every Finalise call in this class.
        Dim sqlLoggingConnStr As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try
            'evict from cache
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' The loop bound is read once, so each pass takes one item and re-adds it only if
                ' its expiry is still in the future, and every item present at the start is
                ' examined once.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
            Next

            'look for item in the cache
            For Each cacheItemTemp As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A capped item holds only the first MaxRows rows, so it is reused only for an
                ' exact ID match. An uncapped item with no ID holds every row and can serve any
                ' request, because ApplyLinq filters it later. Example: a cached full list serves
                ' Get(5).
                If cacheItemTemp.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cacheItemTemp.AssetTypeID, AssetTypeID) Then
                        cacheResult = cacheItemTemp
                        Exit For
                    End If
                ElseIf cacheItemTemp.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cacheItemTemp.AssetTypeID, AssetTypeID) Then
                    cacheResult = cacheItemTemp
                    Exit For
                End If
            Next

            'if cache not found in the cache, goto db to get it
            If cacheResult.MasterData Is Nothing Then
                ' Ticks give the new cache item an ID that CacheExists can look up.
                cacheResult.CacheItemID = DateTime.Now.Ticks

                ' Timeout, expiry minutes and row cap are per-procedure settings supplied by the
                ' data layer.
                cacheResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetType)
                cacheResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetType)
                cacheResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetType)

                Dim Conn As Connection = New Connection

                Dim Cmd As SqlCommand
                Dim Adp As SqlDataAdapter = New SqlDataAdapter
                Dim tempDT As DataTable = New DataTable

                ' Tags this call so that Finalise can tie its log entries together.
                Dim connRef As Long = DateTime.Now.Ticks


                cacheResult.Parameters = cacheResult.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception so the catch blocks below record it
                    ' through Finalise.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Conn.ConnectionError)
                    End If

                    Cmd = New SqlCommand
                    Cmd.Connection = Conn.Conn
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandTimeout = cacheResult.QueryTimeout
                    Cmd.CommandText = cacheResult.ProcName
                    Cmd.Parameters.AddRange(cacheResult.SQLParameters.ToArray)

                    Adp.SelectCommand = Cmd

                    ' BeginLoadData and EndLoadData bracket Fill so the table's notifications and
                    ' constraints are suspended while rows load.
                    tempDT.BeginLoadData()
                    Adp.Fill(tempDT)
                    tempDT.EndLoadData()

                    ' Example: with MaxRows 500 and 620 rows returned, only the first 500 are kept
                    ' and IsMaxRows is set. If MaxRows is Nothing, the comparison gives Nothing,
                    ' which If treats as False, so no rows are cut.
                    If tempDT.Rows.Count > cacheResult.MaxRows Then
                        cacheResult.IsMaxRows = True
                        tempDT = tempDT.AsEnumerable.Take(cacheResult.MaxRows.Value).CopyToDataTable
                    End If

                    cacheResult.MasterData = tempDT
                    ' Only a successful fill reaches this point, so failed reads are never cached.
                    CacheItemList.Add(cacheResult)
                    cacheResult.Finalise(sqlLoggingConnStr, connRef)

                Catch sqlEx As SqlException
                    cacheResult.Finalise(sqlLoggingConnStr, connRef, , , sqlEx)
                Catch ex As Exception
                    cacheResult.Finalise(sqlLoggingConnStr, connRef, , ex)
                Finally
                    ' Runs on success and failure alike, so the connection and adapter are
                    ' released before the Success check.
                    If Not Conn Is Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    Adp.Dispose()
                End Try

                ' On failure the item carrying the error is returned unfiltered, and the max-rows
                ' handler and ApplyLinq are skipped.
                If Not cacheResult.Success Then
                    Return cacheResult
                End If

            End If

            If cacheResult.IsMaxRows Then
                ' Fires for capped cache hits as well as fresh reads, so the caller can react to
                ' truncated data.
                APSV.HandleDALIsMaxRows?.Invoke(cacheResult)
            End If

            ' The same ApplyLinq filter runs whether the table came from the cache or the
            ' database.
            retVal = cacheResult.ApplyLinq(AssetTypeID)

        Finally
            ' Runs even on the early failure return above, so the hourglass shown for a database
            ' read is always hidden.
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the AssetTypeID the procedure writes back.
    ''' </summary>
    Public Function Save(AssetTypeID As Integer?,
                         AssetTypeName As String,
                         HasModuleSerialNo As Boolean,
                         AssetTypeRef As String,
                         EWCCode As String,
                         IsCheckInPhotoReq As Boolean,
                         HasSIM As Boolean,
                         HasSmartMeterGroup As Boolean) As ProcResult

        Dim allParams As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim procResult As ProcResult
        Dim sqlLoggingConnStr As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try
            'Add parameters
            allParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.InputOutput, AssetTypeID))
            allParams.Add(ParameterHelper.CreateParameter("AssetTypeName", SqlDbType.VarChar, ParameterDirection.Input, AssetTypeName))
            allParams.Add(ParameterHelper.CreateParameter("HasModuleSerialNo", SqlDbType.Bit, ParameterDirection.Input, HasModuleSerialNo))
            allParams.Add(ParameterHelper.CreateParameter("AssetTypeRef", SqlDbType.VarChar, ParameterDirection.Input, AssetTypeRef))
            allParams.Add(ParameterHelper.CreateParameter("EWCCode", SqlDbType.VarChar, ParameterDirection.Input, EWCCode))
            allParams.Add(ParameterHelper.CreateParameter("IsCheckInPhotoReq", SqlDbType.Bit, ParameterDirection.Input, IsCheckInPhotoReq))
            allParams.Add(ParameterHelper.CreateParameter("HasSIM", SqlDbType.Bit, ParameterDirection.Input, HasSIM))
            allParams.Add(ParameterHelper.CreateParameter("HasSmartMeterGroup", SqlDbType.Bit, ParameterDirection.Input, HasSmartMeterGroup))

            procResult = New ProcResult With {.ProcName = "usp_SaveAssetType",
                                              .RootName = "AssetType",
                                              .Parameters = allParams,
                                              .ProcType = Constants.Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim Conn As Connection = New Connection
            Dim Cmd As SqlCommand

            Dim connRef As Long = DateTime.Now.Ticks

            Try
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(Conn.ConnectionError)
                End If

                Cmd = New SqlCommand
                Cmd.Connection = Conn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetType)
                Cmd.CommandText = procResult.ProcName
                Cmd.Parameters.AddRange(allParams.ToArray)

                Cmd.ExecuteNonQuery()

                ' A missing output ID is treated as a failure and is recorded through the general
                ' exception catch.
                If Cmd.Parameters("@AssetTypeID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for AssetTypeID")
                Else
                    procResult.ReturnValue = CType(Cmd.Parameters("@AssetTypeID").Value, Integer?)
                End If

                ' Only outside web mode, the data layer's DBWebCacheExpiry is called with the
                ' fixed code used for this save.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17661)

                procResult.Finalise(sqlLoggingConnStr, connRef)

            Catch sqlEx As SqlException
                procResult.Finalise(sqlLoggingConnStr, connRef, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(sqlLoggingConnStr, connRef, , ex)
            Finally
                ' Related caches are expired in Finally, so they are cleared even when the save
                ' fails.
                CacheExpiry.ExpireSaveRelatedCache()
                If Not Conn Is Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return procResult

    End Function

    ''' <summary>
    ''' Runs usp_DeleteAssetType for one ID and returns a ProcResult that carries any error instead
    ''' of throwing it.
    ''' </summary>
    Public Function Delete(AssetTypeID As Integer?) As ProcResult

        Dim allParams As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim procResult As ProcResult
        Dim sqlLoggingConnStr As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try
            'Add parameters
            allParams.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))

            procResult = New ProcResult With {.ProcName = "usp_DeleteAssetType",
                                              .RootName = "AssetType",
                                              .Parameters = allParams,
                                              .ProcType = Constants.Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim Conn As Connection = New Connection
            Dim Cmd As SqlCommand

            Dim connRef As Long = DateTime.Now.Ticks

            Try
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(Conn.ConnectionError)
                End If

                Cmd = New SqlCommand
                Cmd.Connection = Conn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAssetType)
                Cmd.CommandText = procResult.ProcName
                Cmd.Parameters.AddRange(allParams.ToArray)

                Cmd.ExecuteNonQuery()

                ' Only outside web mode, DBWebCacheExpiry is called with the fixed code used for
                ' this delete.
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(17660)

                procResult.Finalise(sqlLoggingConnStr, connRef)

            Catch sqlEx As SqlException
                procResult.Finalise(sqlLoggingConnStr, connRef, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(sqlLoggingConnStr, connRef, , ex)
            Finally
                ' Delete-related caches are cleared whether or not the delete succeeded, so later
                ' reads go back to the database.
                CacheExpiry.ExpireDeleteRelatedCache()
                If Not Conn Is Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        ' The caller checks the result's own state for success, because database errors were
        ' caught above.
        Return procResult

    End Function

#End Region

End Class
End Namespace

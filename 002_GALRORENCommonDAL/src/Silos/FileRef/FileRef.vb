' Reads, saves and deletes FileRef rows through stored procedures, keeping an in-memory cache of
' read results on each API instance. Get finds the caller's composite username when a web user ID
' is given, drops expired cache entries, and reuses the newest entry whose FileRefID matches.
' Otherwise it runs usp_GetFileRef, trims the rows to the configured limit and caches them.
' Results come back through CacheItem.ApplyLinq, which returns a copy filtered to the client IDs
' the web user may see. Save and Delete run their procedures and then clear the caches of FileRef
' and file-related silos through CacheExpiry, so later reads go back to the database.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace Silos.FileRef

Public Class API

    ''' <summary>
    ''' Credentials for every connection that Get, Save and Delete open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Caching"

    ''' <summary>
    ''' Cache entries for this instance. Get prunes this list and adds to it, and CacheExpiry clears
    ''' the list held by APSV.DataLayer.FileRef. BlockingCollection lets TryTake and Add run from
    ''' several threads.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "FileRef"

    ''' <summary>
    ''' Default property, so api(id) works. True only when exactly one entry has the given
    ''' CacheItemID, so both zero and duplicate entries give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region "Top Level Methods"

    ''' <summary>
    ''' Both filters are optional. A successful call returns a new CacheItem built by ApplyLinq. A
    ''' failure returns the unfiltered item, finalised with the error.
    ''' </summary>
    Public Function [Get](Optional FileRefID As Int32? = Nothing, Optional WebUID As Int32? = Nothing) As CacheItem

        ' Created up front so every early return has an item to finalise. Its MasterData stays
        ' Nothing until a cache hit replaces the item or a fetch fills it, and the check before
        ' the fetch relies on this.
        Dim cacheItemNew As New CacheItem(FileRefID) With {.ProcName = "usp_GetFileRef", .RootName = "FileRef", .RootDisplayName = "FileRef"}

        Dim compositeUsername As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' In web mode, a call without WebUID returns at once, finalised with True as the last
            ' argument, and never reaches the cache or the database.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                cacheItemNew.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItemNew
            End If

            If WebUID.HasValue Then
                ' If the security lookup fails, its extended error message is returned. On
                ' success, the first row's composite username is passed to each later Finalise.
                Dim securityResult = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityResult.Success Then
                    cacheItemNew.Finalise(compositeUsername, Nothing, securityResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItemNew
                End If
                compositeUsername = securityResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Pruning pass that takes each entry once, up to the count at loop start, and re-adds
            ' only unexpired ones. With 3 entries and 1 expired, there are 3 takes and 2 re-adds,
            ' leaving 2.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Entries with the latest expiry come first, so the most recently cached match wins. A
            ' hit replaces cacheItemNew, and because that item already has data, the fetch below
            ' is skipped.
            For Each item In CacheItemList.OrderByDescending(Function(cacheEntry) cacheEntry.ExpiryDateTime) ' loop cache from youngest to oldest
                If item.IsMaxRows Then
                    ' if cache entry hit the max rows limit the only reuse it if the filter values match as well
                    If item.FileRefID.ExactMatch(FileRefID) Then
                        cacheItemNew = item
                        Exit For 'item is still in cache at this point
                    End If
                Else
                    If item.FileRefID.ExactMatch(FileRefID) _
                    Then
                        cacheItemNew = item
                        Exit For 'item is still in cache at this point
                    End If
                End If
            Next

            If cacheItemNew.MasterData Is Nothing Then
                ' The ID comes from the current ticks. Timeout, expiry minutes and row limit are
                ' each looked up for this procedure.
                cacheItemNew.CacheItemID = DateTime.Now.Ticks
                cacheItemNew.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetFileRef)
                cacheItemNew.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetFileRef)
                cacheItemNew.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetFileRef)
                Using sqlConnection As New Connection, sqlAdapter As New SqlDataAdapter 'opens the connection
                    Dim sqlCommand As SqlCommand
                    Dim masterDataNew As New DataTable
                    Dim startTicks As Int64 = DateTime.Now.Ticks
                    ' Each SQLParameters read builds new SqlParameter objects. Parameters keeps
                    ' one set for the result and the command gets a second set, because ADO.NET
                    ' lets a SqlParameter belong to only one collection.
                    cacheItemNew.Parameters = cacheItemNew.SQLParameters
                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception, so the Catch blocks finalise the
                        ' item with the connection error text.
                        If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConnection.ConnectionError)
                        sqlCommand = New SqlCommand With {.Connection = sqlConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemNew.QueryTimeout, .CommandText = cacheItemNew.ProcName}
                        sqlCommand.Parameters.AddRange(cacheItemNew.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = sqlCommand
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints while the adapter fills the table.
                        masterDataNew.BeginLoadData()
                        sqlAdapter.Fill(masterDataNew)
                        masterDataNew.EndLoadData()
                        ' Over the limit, only the first MaxRows rows are kept and the item is
                        ' flagged. With MaxRows 500 and 620 rows returned, 500 are cached and
                        ' IsMaxRows is True.
                        If masterDataNew.Rows.Count > cacheItemNew.MaxRows Then
                            cacheItemNew.IsMaxRows = True
                            masterDataNew = masterDataNew.AsEnumerable.Take(cacheItemNew.MaxRows).CopyToDataTable
                        End If
                        cacheItemNew.MasterData = masterDataNew
                        ' Only a successful fill reaches this line, so failed fetches are never
                        ' cached. A SqlException is passed to Finalise in its own slot, and any
                        ' other exception in the slot before it.
                        Me.CacheItemList.Add(cacheItemNew)
                        cacheItemNew.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        cacheItemNew.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItemNew.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        sqlConnection.CloseConn()
                    End Try
                End Using

                ' test result
                If Not cacheItemNew.Success Then
                    ' On failure ApplyLinq is skipped and the item returns unfiltered.
                    Return cacheItemNew
                End If
            End If

            If cacheItemNew.IsMaxRows Then
                ' Runs for both fresh and cached truncated results, so the handler hears about
                ' every limited read.
                APSV.HandleDALIsMaxRows?.Invoke(cacheItemNew)
            End If

            ' ApplyLinq copies, clones or rebuilds the rows, so callers never get the cached
            ' DataTable itself.
            Return cacheItemNew.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns before any fetch.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the FileRefID the procedure sends back.
    ''' </summary>
    Public Function Save(FileChecksum As String, FileExtension As String, FileName As String, FileRefID As Int32?, FileSubTypeID As Int32?, WebUID As Int32?, FileSizeMB As Decimal?, ClientID As Int32?) As ProcResult

        Dim sqlParameters As New List(Of SqlParameter)
        Dim compositeUsername As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            ' Initialise SqlParameter(s) with any passed values
            sqlParameters.Add(ParameterHelper.CreateParameter("FileChecksum", SqlDbType.VarChar, ParameterDirection.Input, FileChecksum))
            sqlParameters.Add(ParameterHelper.CreateParameter("FileExtension", SqlDbType.VarChar, ParameterDirection.Input, FileExtension))
            sqlParameters.Add(ParameterHelper.CreateParameter("FileName", SqlDbType.VarChar, ParameterDirection.Input, FileName))
            ' InputOutput, so the procedure's value can be read back after the call.
            sqlParameters.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.InputOutput, FileRefID))
            sqlParameters.Add(ParameterHelper.CreateParameter("FileSubTypeID", SqlDbType.Int, ParameterDirection.Input, FileSubTypeID))
            sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
            sqlParameters.Add(ParameterHelper.CreateParameter("FileSizeMB", SqlDbType.Decimal, ParameterDirection.Input, FileSizeMB))
            sqlParameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

            Dim procResult As New ProcResult With {.ProcName = "usp_SaveFileRef", .RootName = "FileRef", .Parameters = sqlParameters, .ProcType = Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()
            Using sqlConnection As New Connection 'opens the connection
                Dim sqlCommand As SqlCommand
                Dim startTicks As Int64 = DateTime.Now.Ticks
                Try
                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConnection.ConnectionError)
                    ' The timeout is looked up for this procedure. Writes have no row limit and no
                    ' caching.
                    sqlCommand = New SqlCommand With {.Connection = sqlConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveFileRef), .CommandText = procResult.ProcName}
                    sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                    sqlCommand.ExecuteNonQuery()
                    ' The lookup uses the @-prefixed name. A null output becomes a failure result
                    ' through the general Catch, even though the procedure ran.
                    If sqlCommand.Parameters("@FileRefID").Value Is DBNull.Value Then Throw New Exception("No value was returned for FileRefID")
                    procResult.ReturnValue = sqlCommand.Parameters("@FileRefID").Value
                    ' Outside web mode, a web cache expiry record is saved after a successful
                    ' save.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(18395)
                    End If
                    procResult.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    procResult.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' In Finally, so related caches are cleared whether or not the save succeeded,
                    ' before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    sqlConnection.CloseConn()
                End Try
            End Using

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Only FileRefID is sent to usp_DeleteFileRef, and the result carries no ReturnValue.
    ''' </summary>
    Public Function Delete(FileRefID As Int32?, Optional ClientID As Int32? = Nothing) As ProcResult

        Dim sqlParameters As New List(Of SqlParameter)
        Dim compositeUsername As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            sqlParameters.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            Dim procResult As New ProcResult With {.ProcName = "usp_DeleteFileRef", .RootName = "FileRef", .Parameters = sqlParameters, .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()
            Using sqlConnection As New Connection 'opens the connection
                Dim sqlCommand As SqlCommand
                Dim startTicks As Int64 = DateTime.Now.Ticks
                Try
                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConnection.ConnectionError)
                    sqlCommand = New SqlCommand With {.Connection = sqlConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteFileRef), .CommandText = procResult.ProcName}
                    sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                    sqlCommand.ExecuteNonQuery()
                    ' Outside web mode, a web cache expiry record is saved after a successful
                    ' delete.
                    If Not APSV.IsWeb Then
                        APSV.DataLayer.DBWebCacheExpiry.Save(18397)
                    End If
                    procResult.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    procResult.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Also in Finally, so caches are cleared even when the delete fails.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    sqlConnection.CloseConn()
                End Try
            End Using

            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

''' <summary>
''' Clears cache lists on APSV.DataLayer silos whose rows can involve files. Both subs clear the
''' same seventeen lists, including FileRef, FileRef_FileStorageList and FileRef_OrphanList.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        With APSV.DataLayer
            .AssetServiceFile.CacheItemList.Clear()
            .ClientInvoiceFile.CacheItemList.Clear()
            .ClientInvoiceFile_WebList.CacheItemList.Clear()
            .ClientInvoiceQueryFile.CacheItemList.Clear()
            .DispatchOrderFile.CacheItemList.Clear()
            .FileRef.CacheItemList.Clear()
            .FileRef_FileStorageList.CacheItemList.Clear()
            .FileRef_OrphanList.CacheItemList.Clear()
            .RepatAssetActionFile.CacheItemList.Clear()
            .ReportFile.CacheItemList.Clear()
            .ReportFile_Pending.CacheItemList.Clear()
            .SalesOrderFile.CacheItemList.Clear()
            .SalesOrderLine_AuditTrail.CacheItemList.Clear()
            .SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            .SalesOrderLineFile.CacheItemList.Clear()
            .ServiceContractFile.CacheItemList.Clear()
            .TemplateFile.CacheItemList.Clear()
        End With
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
        With APSV.DataLayer
            .AssetServiceFile.CacheItemList.Clear()
            .ClientInvoiceFile.CacheItemList.Clear()
            .ClientInvoiceFile_WebList.CacheItemList.Clear()
            .ClientInvoiceQueryFile.CacheItemList.Clear()
            .DispatchOrderFile.CacheItemList.Clear()
            .FileRef.CacheItemList.Clear()
            .FileRef_FileStorageList.CacheItemList.Clear()
            .FileRef_OrphanList.CacheItemList.Clear()
            .RepatAssetActionFile.CacheItemList.Clear()
            .ReportFile.CacheItemList.Clear()
            .ReportFile_Pending.CacheItemList.Clear()
            .SalesOrderFile.CacheItemList.Clear()
            .SalesOrderLine_AuditTrail.CacheItemList.Clear()
            .SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
            .SalesOrderLineFile.CacheItemList.Clear()
            .ServiceContractFile.CacheItemList.Clear()
            .TemplateFile.CacheItemList.Clear()
        End With
    End Sub
End Class

''' <summary>
''' One cached read for a FileRefID filter. It extends the framework cache item with its procedure
''' parameter and client-based row filtering.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "SP Parameters"

    Public Property FileRefID As Int32?

    ''' <summary>
    ''' Each read returns a new list holding a new parameter built from the current FileRefID.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID)}
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim returnValue As New List(Of SqlParameter)
            returnValue.AddRange(SQLParameters)
            Return returnValue
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Leaves FileRefID as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(FileRefID As Int32?)
        Me.FileRefID = FileRefID
    End Sub

    Public Function ApplyLinq(WebUID As Int32?) As CacheItem

        ' Copies the metadata but not MasterData, which is set below from this item's rows.
        Dim cacheItemNew As New CacheItem(FileRefID) With {.CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}

        Dim rowSecurityClientIDList As New List(Of Int32?)

        If WebUID.HasValue Then
            ' Distinct CLIENTID values from the web user's RowSecurity rows.
            rowSecurityClientIDList = APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data.DistinctValues(Of Int32?)(DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim filteredData As IEnumerable(Of DataRow)
            Try

                ' Rows with a null CLIENTID always pass, and other rows pass only if their client
                ' is allowed. With allowed {4, 7}, rows for 4, 7 and null stay and a row for 9 is
                ' dropped. ToList runs the filter inside the Try, so errors get wrapped.
                filteredData = MasterData.AsEnumerable.Where _
                       (Function(row) If(WebUID Is Nothing, True, If(row.Field(Of Int32?)(Fields.CLIENTID).HasValue _
                                                                    , rowSecurityClientIDList.Contains(row.Field(Of Int32?)(Fields.CLIENTID)), True))) _
                            .Select(Function(row) row).ToList()


            Catch ex As Exception
                Throw New Exception("Linq filtering exception for FileRef", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
            ' which keeps the schema but no rows.
            If Not filteredData Is Nothing AndAlso filteredData.Count > 0 Then
                cacheItemNew.MasterData = filteredData.CopyToDataTable
            Else
                cacheItemNew.MasterData = MasterData.Clone
            End If
        Else
            ' Without WebUID, every row is copied unfiltered.
            cacheItemNew.MasterData = MasterData.Copy
        End If
        Return cacheItemNew

    End Function

End Class

End Namespace

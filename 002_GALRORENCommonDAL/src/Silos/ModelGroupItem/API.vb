' Reads, saves and deletes model group items through stored procedures, and keeps read results in
' an in-memory list of CacheItem entries. Get first drops expired entries, then tries to reuse a
' cached result whose parameters are the same as the request or broader. Only on a miss does it
' query the database, storing the new table before filtering it with ApplyLinq. Save and Delete
' run their procedures directly and, whatever the outcome, clear this cache and related ones
' through CacheExpiry so that later reads refetch. Each call stamps the last activity time and
' wraps its work in the shared hourglass callbacks.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.ModelGroupItem

    Public Class API

#Region "Declarations"
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Get prunes, reads and adds entries in this list, and CacheExpiry clears it; TryTake lets
        ''' pruning remove entries one at a time.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ModelGroupItem"
#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this id, so both a missing id and a
                ' duplicated id give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#Region "Data Objects"

#Region "Get Functions"

        ''' <summary>
        ''' Parameters left as Nothing or False ask for the broadest result; the item returned is
        ''' the cached or fresh table passed through ApplyLinq with the requested filters.
        ''' </summary>
        Public Function [Get](Optional ByVal AssetTypeID As Integer? = Nothing,
                        Optional ByVal ClientID As Integer? = Nothing,
                        Optional ByVal ModelGroupID As Integer? = Nothing,
                        Optional ByVal ServiceContractID As Integer? = Nothing,
                        Optional IsForeignAssetModelGroup As Boolean = False,
                        Optional IsServiceContractModelGroup As Boolean = False,
                        Optional IsRepatAssetModelGroup As Boolean = False,
                        Optional IsNotDefault As Boolean = False) As CacheItem

            ' Starts as a fresh, unloaded item; a cache hit below replaces it, and only a fresh
            ' item reaches the database query.
            Dim lItem As New CacheItem(AssetTypeID, ClientID, ModelGroupID, ServiceContractID, IsForeignAssetModelGroup, IsServiceContractModelGroup, IsRepatAssetModelGroup, IsNotDefault) With {.ProcName = "usp_GetModelGroupItem", .RootName = "ModelGroupItem", .RootDisplayName = "ModelGroupItem"}
            Dim lAuditDesc As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try
                'remove any which have expired
                For i As Integer = 1 To CacheItemList.Count
                    Dim lExpired As CacheItem = Nothing
                    ' Each pass takes one entry and puts it back only if it has not yet expired,
                    ' so after Count passes every expired entry is gone; an entry expiring exactly
                    ' now is dropped.
                    If CacheItemList.TryTake(lExpired) AndAlso lExpired.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(lExpired)
                Next

                'check for meeting requirements
                For Each lCacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' Entries are tried latest-expiring first, so the most recently loaded match
                    ' wins. A truncated result is reused only for identical parameters, because
                    ' rows a different request needs may have been cut off.
                    If lCacheItem.IsMaxRows Then
                        'if max rows, then only reuse if exact params
                        If ExactMatch(lCacheItem.AssetTypeID, AssetTypeID) AndAlso ExactMatch(lCacheItem.ClientID, ClientID) AndAlso ExactMatch(lCacheItem.ModelGroupID, ModelGroupID) AndAlso ExactMatch(lCacheItem.ServiceContractID, ServiceContractID) AndAlso ExactMatch(lCacheItem.IsForeignAssetModelGroup, IsForeignAssetModelGroup) AndAlso ExactMatch(lCacheItem.IsServiceContractModelGroup, IsServiceContractModelGroup) AndAlso ExactMatch(lCacheItem.IsRepatAssetModelGroup, IsRepatAssetModelGroup) AndAlso ExactMatch(lCacheItem.IsNotDefault, IsNotDefault) Then
                            lItem = lCacheItem
                            Exit For
                        End If
                    Else
                        ' A complete result can serve any request it covers: a cached Nothing id
                        ' or False flag accepts any requested value, a set one must match, and
                        ' ClientID must always match exactly. Example: an entry cached with only
                        ' ClientID 5 serves a request for ClientID 5 and AssetTypeID 3, and
                        ' ApplyLinq then narrows its rows.
                        If (Not lCacheItem.AssetTypeID.HasValue OrElse ExactMatch(lCacheItem.AssetTypeID, AssetTypeID)) AndAlso ExactMatch(lCacheItem.ClientID, ClientID) AndAlso (Not lCacheItem.ModelGroupID.HasValue OrElse ExactMatch(lCacheItem.ModelGroupID, ModelGroupID)) AndAlso (Not lCacheItem.ServiceContractID.HasValue OrElse ExactMatch(lCacheItem.ServiceContractID, ServiceContractID)) AndAlso (Not lCacheItem.IsForeignAssetModelGroup OrElse lCacheItem.IsForeignAssetModelGroup = IsForeignAssetModelGroup) AndAlso (Not lCacheItem.IsServiceContractModelGroup OrElse lCacheItem.IsServiceContractModelGroup = IsServiceContractModelGroup) AndAlso (Not lCacheItem.IsRepatAssetModelGroup OrElse lCacheItem.IsRepatAssetModelGroup = IsRepatAssetModelGroup) AndAlso (Not lCacheItem.IsNotDefault OrElse lCacheItem.IsNotDefault = IsNotDefault) Then
                            'if not, then hit if cache params are more generic than the requested params
                            lItem = lCacheItem
                            Exit For
                        End If
                    End If
                Next

                ' Entries added here get MasterData only after a completed load, so an empty value
                ' means no cache hit and a new load is needed.
                If lItem.MasterData Is Nothing Then
                    ' The current tick count becomes the entry id that CacheExists looks up.
                    lItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row cap all come from per-procedure settings in
                    ' the data layer.
                    lItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetModelGroupItem)
                    lItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetModelGroupItem)
                    lItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetModelGroupItem)

                    Dim lConn As New Framework.Connection
                    Dim lCmd As SqlClient.SqlCommand
                    Dim lAdap As New SqlClient.SqlDataAdapter
                    Dim lTable As New DataTable
                    Dim lAuditID As Long = DateTime.Now.Ticks

                    lItem.Parameters = lItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so that it is recorded through
                        ' the general catch below.
                        If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(lConn.ConnectionError)
                        End If

                        lCmd = New SqlClient.SqlCommand With {
                            .Connection = lConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = lItem.QueryTimeout,
                            .CommandText = lItem.ProcName
                        }

                        lCmd.Parameters.AddRange(lItem.SQLParameters.ToArray)

                        lAdap.SelectCommand = lCmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill adds rows, and EndLoadData restores them.
                        lTable.BeginLoadData()
                        lAdap.Fill(lTable)
                        lTable.EndLoadData()

                        'apply maxrows
                        If lTable.Rows.Count > lItem.MaxRows Then
                            ' Over the cap, only the first MaxRows rows are kept and the entry is
                            ' flagged; for example, a cap of 500 with 620 rows returned keeps 500,
                            ' and later calls reuse this entry only for identical parameters.
                            lItem.IsMaxRows = True
                            lTable = lTable.AsEnumerable.Take(lItem.MaxRows).CopyToDataTable
                        End If

                        lItem.MasterData = lTable
                        ' Added only after Fill and truncation succeed, so a query that throws
                        ' never leaves an entry in the cache.
                        CacheItemList.Add(lItem)

                        lItem.Finalise(lAuditDesc, lAuditID)

                    Catch ex As SqlClient.SqlException
                        lItem.Finalise(lAuditDesc, lAuditID, sqlException:=ex)
                    Catch ex As Exception
                        lItem.Finalise(lAuditDesc, lAuditID, exception:=ex)
                    Finally
                        ' lConn is always created above, so closing and disposing run on every
                        ' path.
                        If lConn IsNot Nothing Then
                            lConn.CloseConn()
                        End If
                        lConn.Dispose()
                        lAdap.Dispose()
                    End Try

                    ' On failure the unfiltered item is returned at once, skipping both the
                    ' max-rows callback and ApplyLinq.
                    If Not lItem.Success Then Return lItem
                End If

                ' Fires for cache hits and fresh loads alike whenever the entry was truncated.
                If lItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(lItem)
                ' ClientID is not passed because every hit already matched it exactly, and a fresh
                ' load was queried with it.
                Return lItem.ApplyLinq(AssetTypeID, ModelGroupID, ServiceContractID, IsForeignAssetModelGroup, IsServiceContractModelGroup, IsRepatAssetModelGroup, IsNotDefault)

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region "Save Functions"

        ''' <summary>
        ''' Inserts or updates through usp_SaveModelGroupItem and returns a ProcResult whose
        ''' ReturnValue is the id the procedure writes back. Database and connection errors are
        ''' recorded on the result through Finalise rather than thrown.
        ''' </summary>
        Public Function Save(AssetModelID As Integer?,
                             ModelGroupID As Integer?,
                             ModelGroupItemID As Integer?,
                             Optional ClientID As Integer? = Nothing) As Framework.ProcResult

            Dim lParams As New List(Of SqlClient.SqlParameter)
            Dim lAuditDesc As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try
                'populate SQL parameters
                lParams.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
                lParams.Add(Helpers.ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID))
                ' InputOutput so that the procedure can hand back the item id, which is read after
                ' execution below.
                lParams.Add(Helpers.ParameterHelper.CreateParameter("ModelGroupItemID", SqlDbType.Int, ParameterDirection.InputOutput, ModelGroupItemID))

                Dim lProcResult As New Framework.ProcResult With {.ProcName = "usp_SaveModelGroupItem", .RootName = "ModelGroupItem", .Parameters = lParams, .ProcType = Constants.Enums.ProcType.SAVE}

                'now call proc

                APSV.ShowDALHourGlass?.Invoke()

                Dim lConn As New Framework.Connection
                Dim lCmd As SqlClient.SqlCommand
                Dim lAuditID As Long = DateTime.Now.Ticks

                Try
                    If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(lConn.ConnectionError)
                    End If

                    lCmd = New SqlClient.SqlCommand With {
                        .Connection = lConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveModelGroupItem),
                        .CommandText = lProcResult.ProcName
                    }

                    lCmd.Parameters.AddRange(lParams.ToArray)
                    lCmd.ExecuteNonQuery()

                    ' A null id is treated as a failure and recorded through the general catch.
                    If lCmd.Parameters("@ModelGroupItemID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ModelGroupItemID")
                    Else
                        lProcResult.ReturnValue = lCmd.Parameters("@ModelGroupItemID").Value
                    End If

                    ' Only non-web runs record this web cache expiry entry.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21467)

                    lProcResult.Finalise(lAuditDesc, lAuditID)

                Catch ex As SqlClient.SqlException
                    lProcResult.Finalise(lAuditDesc, lAuditID, sqlException:=ex)

                Catch ex As Exception
                    lProcResult.Finalise(lAuditDesc, lAuditID, exception:=ex)

                Finally
                    ' Clearing runs even when the save failed, so related cached reads are
                    ' refetched after any save attempt.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If lConn IsNot Nothing Then
                        lConn.CloseConn()
                    End If
                    lConn.Dispose()
                End Try

                Return lProcResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region "Delete Functions"

        ''' <summary>
        ''' Removes one item by id through usp_DeleteModelGroupItem, using the same connection
        ''' handling, error recording and cache clearing as Save but setting no return value.
        ''' </summary>
        Public Function Delete(ModelGroupItemID As Integer?,
                                Optional ClientID As Integer? = Nothing) As Framework.ProcResult

            Dim lParams As New List(Of SqlClient.SqlParameter)
            Dim lAuditDesc As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now
            Try
                'populate SQL parameters

                lParams.Add(Helpers.ParameterHelper.CreateParameter("ModelGroupItemID", SqlDbType.Int, ParameterDirection.Input, ModelGroupItemID))

                Dim lProcResult As New Framework.ProcResult With {.ProcName = "usp_DeleteModelGroupItem", .RootName = "ModelGroupItem", .Parameters = lParams, .ProcType = Constants.Enums.ProcType.DELETE}

                'now call proc

                APSV.ShowDALHourGlass?.Invoke()

                Dim lConn As New Framework.Connection
                Dim lCmd As SqlClient.SqlCommand
                Dim lAuditID As Long = DateTime.Now.Ticks

                Try
                    If Not lConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(lConn.ConnectionError)
                    End If

                    lCmd = New SqlClient.SqlCommand With {
                        .Connection = lConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteModelGroupItem),
                        .CommandText = lProcResult.ProcName
                    }

                    lCmd.Parameters.AddRange(lParams.ToArray)
                    lCmd.ExecuteNonQuery()

                    ' As in Save, only non-web runs record a web cache expiry entry.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21463)

                    lProcResult.Finalise(lAuditDesc, lAuditID)

                Catch ex As SqlClient.SqlException
                    lProcResult.Finalise(lAuditDesc, lAuditID, sqlException:=ex)

                Catch ex As Exception
                    lProcResult.Finalise(lAuditDesc, lAuditID, exception:=ex)

                Finally
                    ' Cleared even on failure, as in Save.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If lConn IsNot Nothing Then
                        lConn.CloseConn()
                    End If
                    lConn.Dispose()
                End Try

                Return lProcResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#End Region

    End Class
End Namespace

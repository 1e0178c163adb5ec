' Reads asset instances through a stored procedure backed by an in-memory expiring cache, and
' deletes them through another procedure. Get purges expired entries and reuses the
' latest-expiring cached item whose AssetInstanceID matches exactly. Otherwise it queries the
' database, trims the result to the configured row limit, caches it and returns it. Failures come
' back inside the returned object rather than as exceptions. Delete runs its procedure and then
' triggers related cache expiry. Both methods stamp the last-activity time and wrap their work in
' busy-cursor show and hide callbacks.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data

Namespace Silos.AssetInstance

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "AssetInstance"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts matches by CacheItemID, which Get sets from clock ticks; true only for
            ' exactly one match.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetInstanceID As Int32? = Nothing) As CacheItem
        ' Starts as an empty item keyed by the requested ID and is replaced by a cached item on a
        ' hit; a MasterData of Nothing marks a miss.
        Dim Response As New CacheItem(AssetInstanceID)
        With Response
            .ProcName = "usp_GetAssetInstance"
            .RootName = "AssetInstance"
            .RootDisplayName = "AssetInstance"
        End With

        '**** Variables

        Dim ErrorMsg As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            '' Purge expired items
            Dim purgeTime As Date = Date.Now
            ' Loops over a snapshot of the count, taking each item and re-adding it only if it
            ' expires after purgeTime. With the default queue-backed collection, each item is
            ' examined once and expired ones are dropped. A failed TryTake leaves taken as
            ' Nothing, and AndAlso skips it.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > purgeTime Then
                    CacheItemList.Add(taken)
                End If
            Next

            '' Find the highest matching cache item
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                '' Ensure any cached MaxRows list is valid in terms of search parameters
                If item.IsMaxRows Then

                    '' Ignore max rows cahed item if the search criteria are narrower (more filtered) than the maximum row set
                    If Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetInstanceID, AssetInstanceID) Then
                        Continue For
                    End If
                    ' Both branches require an exact ID match, so a max-rows item is reused only
                    ' for the ID it was loaded with. Items are tried latest-expiry first, so the
                    ' freshest match wins.
                    Response = item
                    Exit For
                Else

                    '' Use the highest non max row cached item that matches search criteria
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.AssetInstanceID, AssetInstanceID) Then
                        Response = item
                        Exit For
                    End If

                End If
            Next

            ' Only a miss reaches the database; a cached item always has MasterData set, because
            ' items are added to the cache after the fill.
            If Response.MasterData Is Nothing Then

                With Response
                    ' Clock ticks give each load its own ID, so two loads a moment apart get
                    ' different IDs; CacheExists looks up this value.
                    .CacheItemID = Date.Now.Ticks
                    .QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetInstance)
                    .CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetInstance)
                    .MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetInstance)
                End With

                With New Connection
                    Dim sqlComm As SqlClient.SqlCommand
                    Dim sqlAdaptor As New SqlClient.SqlDataAdapter
                    Dim masterDataTable As New DataTable
                    Dim start As Long = Date.Now.Ticks

                    Response.Parameters = Response.SQLParameters

                    Try
                        '' Show busy cursor
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke
                        If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(.ConnectionError)
                        End If

                        sqlComm = New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure,
                                                                 .CommandTimeout = Response.QueryTimeout,
                                                                 .CommandText = Response.ProcName}
                        sqlComm.Connection = .Conn
                        sqlComm.Parameters.AddRange(Response.SQLParameters.ToArray)
                        sqlAdaptor.SelectCommand = sqlComm

                        ' Suspends notifications, index maintenance and constraints during the
                        ' fill; EndLoadData restores them.
                        masterDataTable.BeginLoadData()
                        sqlAdaptor.Fill(masterDataTable)
                        masterDataTable.EndLoadData()

                        '' Handle max rows

                        Dim rows As Integer = masterDataTable.Rows.Count
                        ' Example: with MaxRows 500 and 501 returned rows, the item is marked as
                        ' truncated and keeps the first 500 rows; exactly 500 rows stays
                        ' untruncated.
                        If (rows > Response.MaxRows) Then
                            Response.IsMaxRows = True
                            masterDataTable = masterDataTable.AsEnumerable().Take(Response.MaxRows).CopyToDataTable()
                        End If

                        Response.MasterData = masterDataTable
                        ' Only a successfully filled item is cached; on an error, the uncached
                        ' Response carries the failure back through the Success check below.
                        CacheItemList.Add(Response)
                        Response.Finalise(ErrorMsg, start)
                    Catch sqlException As SqlClient.SqlException
                        Response.Finalise(ErrorMsg, start, sqlException:=sqlException)
                    Catch ex As Exception
                        Response.Finalise(ErrorMsg, start, exception:=ex)
                    Finally
                        .CloseConn()
                        .Dispose()
                        sqlAdaptor.Dispose()
                    End Try

                End With

                '' Leave if proc error
                If Not Response.Success Then
                    ' just return the response item that contains the error
                    Return Response
                End If
            End If

            '' Enforce max rows behaviour
            If Response.IsMaxRows Then
                ' Runs for cached and fresh truncated results alike, so the host is told each time
                ' a limited set is returned.
                Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(Response)
            End If

            Return Response

        Finally

            '' Hide busy cursor
            Common.Helpers.APSV.HideDALHourGlass?.Invoke

        End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult whose error details come from Finalise instead of throwing; the
    ''' parameters are built before the connection opens.
    ''' </summary>
    Public Function Delete(AssetInstanceID As Int32?, Optional IsSystem As Boolean = False) As ProcResult

        '**** Variables

        Dim sqlParams As New List(Of SqlClient.SqlParameter)
        Dim ErrorMsg As String = Nothing

        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            '' Create parameters
            sqlParams.Add(Helpers.ParameterHelper.CreateParameter("AssetInstanceID", SqlDbType.Int, ParameterDirection.Input, AssetInstanceID))
            sqlParams.Add(Helpers.ParameterHelper.CreateParameter("IsSystem", SqlDbType.Bit, ParameterDirection.Input, IsSystem))

            '' Create proc result
            Dim ProcRet As New ProcResult With {
                .ProcName = "usp_DeleteAssetInstance",
                .RootName = "AssetInstance",
                .Parameters = sqlParams,
                .ProcType = ProcType.DELETE
            }

            '' Show busy cursor
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            '' Action procedure
            With New Connection
                Dim sqlComm As SqlClient.SqlCommand
                Dim start As Long = Date.Now.Ticks
                Try
                    If Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(.ConnectionError)
                    End If

                    sqlComm = New SqlClient.SqlCommand With {.CommandType = CommandType.StoredProcedure,
                                                             .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAssetInstance),
                                                             .CommandText = ProcRet.ProcName
                                                            }
                    sqlComm.Connection = .Conn

                    sqlComm.Parameters.AddRange(sqlParams.ToArray)
                    sqlComm.ExecuteNonQuery()

                    ' Reached only when the delete did not throw; web hosts skip this save.
                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21932)
                    End If

                    ProcRet.Finalise(ErrorMsg, start)

                Catch sqlException As SqlClient.SqlException
                    ProcRet.Finalise(ErrorMsg, start, sqlException:=sqlException)
                Catch ex As Exception
                    ProcRet.Finalise(ErrorMsg, start, exception:=ex)
                Finally
                    ' Runs whether the delete succeeded or failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    .CloseConn()
                    .Dispose()
                End Try
            End With

            '' Return result
            Return ProcRet
        Finally

            '' Hide busy cursor
            Common.Helpers.APSV.HideDALHourGlass?.Invoke

        End Try

    End Function

End Class

End Namespace

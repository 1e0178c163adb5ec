' Fetches client invoice rows through the usp_GetClientInvoice_Web stored procedure and keeps the
' results in an in-memory cache that belongs to each API instance. Get first resolves the optional
' web user's name and drops expired cache entries. It then looks for a cached item with the same
' ClientInvoiceID, trying the latest-expiring entry first. On a miss it reads the timeout, expiry
' and row-limit settings from APSV.DataLayer, runs the procedure, cuts the result to the row limit
' and caches it. Either way the caller gets the copy built by CacheItem.ApplyLinq, filtered to the
' web user's permitted clients.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos

Namespace Silos.ClientInvoice_Web

    Public Class API
        ''' <summary>
        ''' Used to open a new connection on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get on this instance. The default BlockingCollection store is a FIFO
        ''' queue, and the expiry sweep in Get relies on that to visit each item once.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ClientInvoice_Web"


        ''' <summary>
        ''' True only when exactly one cached item has this id, so both zero and duplicate matches
        ''' give False. Ids come from DateTime.Now.Ticks when an item is filled from the database.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' ClientInvoiceID is both the stored procedure argument and the cache key. WebUID, when
        ''' given, supplies the user name passed to Finalise and limits the returned rows to that
        ''' user's clients.
        ''' </summary>
        Public Function [Get](Optional ClientInvoiceID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(ClientInvoiceID)

            With cacheItem
                .ProcName = "usp_GetClientInvoice_Web"
                .RootName = "ClientInvoice_Web"
                .RootDisplayName = "ClientInvoice_Web"

            End With

            Dim WebUserName As String = Nothing

            ' Recorded on every call, including calls that return early.
            APSV.LastActivityDateTime = DateTime.Now

            Try
                '-----------------------------------------------------------------------------------
                'caching is not currently enabled for web calls
                '-----------------------------------------------------------------------------------
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    ' Returns before any user lookup, cache or database work. This is the only
                    ' path that passes True as the sixth Finalise argument.
                    cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItem
                End If

                If WebUID.HasValue Then
                    Dim webUser = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not webUser.Success Then
                        cacheItem.Finalise(WebUserName, Nothing, webUser.ExtendedErrorMessage)
                        Return cacheItem
                    End If

                    ' Assumes the user lookup returned at least one row. The name from the first
                    ' row is passed to every later Finalise call.
                    WebUserName = webUser.Data.Rows.Item(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'we need to remove any old cached versions of this item
                'if there is an old version of this data that was stored as part of a wider cacheitem
                'retrieve during a previous get, then this will need to be flushed as the specific get
                'definitely needs to go to the DB to refresh itself
                Dim expiryCheckDateTime = Date.Now
                ' The upper bound is read once, so each item present at the start is taken once.
                ' Expired items (ExpiryDateTime at or before the captured time) are dropped and
                ' live ones go back at the end. For example, three items with one expired leave
                ' two. If another thread empties the collection first, TryTake fails and the sweep
                ' stops.
                For takeCount = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If Not CacheItemList.TryTake(takenItem) Then Exit For
                    If takenItem.ExpiryDateTime <= expiryCheckDateTime Then Continue For
                    CacheItemList.Add(takenItem)
                Next

                'now loop round in reverse date expiry order
                'this way we will always get the freshest item for this user (where data is the same over all contexts)

                For Each item In (From queueItem In CacheItemList Order By queueItem.ExpiryDateTime Descending)
                    'for a maxrows call we look for any item with matching criteria
                    'for a normal call we need an exact match including isMaxrows
                    If item.IsMaxRows Then
                        ' Both branches use the same ClientInvoiceID match. The first hit in
                        ' descending expiry order replaces the new item, so the database step
                        ' below is skipped.
                        If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                'nothing found in cache
                If cacheItem.MasterData Is Nothing Then
                    ' The tick count becomes the id that CacheExists looks up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_Web)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_Web)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_Web)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adp As New SqlClient.SqlDataAdapter
                    Dim tbl As New DataTable
                    Dim sqlQueryStartDateTime = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception, so the general Catch below finalises
                        ' the item with conn.ConnectionError.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }

                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        adp.SelectCommand = cmd
                        tbl.BeginLoadData()
                        adp.Fill(tbl)
                        tbl.EndLoadData()

                        Dim actualRows = tbl.Rows.Count
                        ' MaxRows is nullable; with no value the comparison yields Nothing, which
                        ' If treats as False, so nothing is cut. For example, 1,200 rows with
                        ' MaxRows 1,000 keep the first 1,000 and set IsMaxRows, which later raises
                        ' HandleDALIsMaxRows.
                        If actualRows > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            tbl = tbl.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = tbl

                        ' Only a successful fill reaches this line, so failed queries are never
                        ' cached.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(WebUserName, sqlQueryStartDateTime)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go in a different Finalise argument position from other
                        ' exceptions.
                        cacheItem.Finalise(WebUserName, sqlQueryStartDateTime, Nothing, Nothing, ex)

                    Catch ex As Exception
                        cacheItem.Finalise(WebUserName, sqlQueryStartDateTime, Nothing, ex)

                    Finally
                        'clean up
                        If conn IsNot Nothing Then
                            ' Runs after both success and failure, so each miss releases the
                            ' connection it opened.
                            conn.CloseConn()
                        End If
                        conn.Dispose()

                        adp.Dispose()
                    End Try

                    'was the SQL successful ?
                    If Not cacheItem.Success Then
                        ' A failure returns the unfiltered item with the error recorded by
                        ' Finalise and skips the max-rows alert and ApplyLinq.
                        Return cacheItem
                    End If
                End If

                'Alert for max rows limit
                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' Returns a new item holding copied data rather than the cached instance, so
                ' callers can change the result without touching the cache.
                Return cacheItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit path, including the early returns made before the hourglass
                ' was shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

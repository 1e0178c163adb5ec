' Serves the recipient list for an originator client from an in-memory cache, and runs the stored
' procedure only when no live cached entry can answer the request. Get first drops expired entries
' from the shared collection, then searches the rest newest-first using rules that depend on
' whether an entry was truncated. On a miss it fills a DataTable, cuts it to the configured row
' limit, caches the entry and records the outcome through Finalise. A successful call returns a
' filtered copy made by ApplyLinq, not the cached entry itself.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ForeignAsset_OriginatorRecipientList

    Public Class API

        ''' <summary>
        ''' Used to open a fresh connection each time a cache miss triggers a query.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Entries are added here only after a fill succeeds, and expired ones are removed at the
        ''' start of each Get.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ForeignAsset_OriginatorRecipientList"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Uses Count = 1, so the result is False both when no entry has the id and when two
        ''' entries share it.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional OriginatorClientID As Integer? = Nothing, Optional IsExternal As Boolean = False) As CacheItem

            Dim result As CacheItem
            ' Starts as an empty item that holds the request key. It is replaced if a cached match
            ' is found, so a Nothing MasterData later means a cache miss.
            Dim CacheItem As New CacheItem(OriginatorClientID, IsExternal)

            CacheItem.ProcName = "usp_GetForeignAsset_OriginatorRecipientList"
            CacheItem.RootName = "ForeignAsset_OriginatorRecipientList"
            CacheItem.RootDisplayName = "ForeignAsset_OriginatorRecipientList"
            Dim exceptionMessage As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' The loop runs as many times as the collection held at the start. Each pass takes
                ' one entry and puts it back only if it has not expired. With the default
                ' queue-backed collection, every entry is examined once and only live ones remain.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Ordering by descending expiry makes the most recently loaded matching entry win.
                For Each item As CacheItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)

                    ' A truncated entry holds only part of its result, so it is reused only for
                    ' the exact same client and IsExternal key.
                    If item.IsMaxRows Then

                        If GeneralHelpers.ExactMatch(item.OriginatorClientID, OriginatorClientID) AndAlso
                           GeneralHelpers.ExactMatch(item.IsExternal, IsExternal) Then
                            CacheItem = item
                            Exit For
                        End If

                    Else

                        If GeneralHelpers.ExactMatch(item.OriginatorClientID, OriginatorClientID) Then
                            ' A complete entry loaded with IsExternal False can serve either flag,
                            ' because ApplyLinq narrows rows afterwards. One loaded with True
                            ' serves only True; for example, a request for (5, True) may reuse a
                            ' cached (5, False), but not the reverse.
                            If Not item.IsExternal OrElse item.IsExternal = IsExternal Then
                                CacheItem = item
                                Exit For
                            End If
                        End If

                    End If

                Next

                If CacheItem.MasterData Is Nothing Then

                    ' Populate the CacheItem...

                    CacheItem.CacheItemID = DateTime.Now.Ticks

                    ' Timeout, lifetime and row limit are looked up per stored procedure on every
                    ' miss.
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForeignAsset_OriginatorRecipientList)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForeignAsset_OriginatorRecipientList)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForeignAsset_OriginatorRecipientList)

                    Dim cnCaller As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdp As New SqlDataAdapter
                    Dim dtCache As New DataTable
                    Dim queryStopWatch = DateTime.Now.Ticks

                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so that the Catch below
                        ' reports it through Finalise like any other error.
                        If Not cnCaller.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnCaller.ConnectionError)
                        sqlCmd = New SqlCommand With {.Connection = cnCaller.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}

                        sqlCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray())
                        sqlAdp.SelectCommand = sqlCmd
                        dtCache.BeginLoadData()
                        sqlAdp.Fill(dtCache)
                        dtCache.EndLoadData()
                        Dim rowCount = dtCache.Rows.Count
                        ' MaxRows is nullable; when it is Nothing the comparison is not True and
                        ' no truncation happens. With MaxRows 500 and 620 rows returned, IsMaxRows
                        ' is set and the first 500 rows are kept.
                        If rowCount > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            dtCache = dtCache.AsEnumerable().Take(CacheItem.MaxRows.Value).CopyToDataTable()
                        End If
                        CacheItem.MasterData = dtCache
                        ' The entry is cached before Finalise runs, so later requests can find it.
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(exceptionMessage, queryStopWatch)

                    Catch sqlex As SqlException

                        ' Errors are not rethrown; they are recorded on the item, with SQL errors
                        ' passed in a separate argument from other exceptions.
                        CacheItem.Finalise(exceptionMessage, queryStopWatch, Nothing, Nothing, sqlex)

                    Catch ex As Exception

                        CacheItem.Finalise(exceptionMessage, queryStopWatch, Nothing, ex)

                    Finally

                        ' The connection is closed and disposed whether the fill succeeded or
                        ' failed.
                        If cnCaller IsNot Nothing Then
                            cnCaller.CloseConn()
                        End If
                        cnCaller.Dispose()
                        sqlAdp.Dispose()

                    End Try

                    ' On failure, the uncached, unfiltered item goes back so the caller can read
                    ' Success; the outer Finally still runs.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If

                End If

                If CacheItem.IsMaxRows Then
                    ' The callback receives the cached entry, before any filtering.
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                result = CacheItem.ApplyLinq(IsExternal)

            Finally

                ' Runs on every exit, including the early failure return and cache hits where the
                ' hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

            Return result

        End Function

    End Class

End Namespace

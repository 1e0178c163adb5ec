' Serves the haulier type list from an in-memory cache, running the parameterless stored procedure
' only when no live entry exists. Get drops expired entries from the shared collection and reuses
' the one with the latest expiry, since every entry answers the same query. On a miss it fills a
' DataTable, cuts it to the configured row limit, caches the entry and records the outcome with
' Finalise. Unlike the recipient list, it returns the cached object itself, so callers share its
' DataTable with the cache.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.HaulierType

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Entries are added only after a successful fill, and expired ones are removed at the
        ''' start of each Get.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "HaulierType"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has the id.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get]() As CacheItem

            Dim result As CacheItem
            ' Its MasterData stays Nothing unless a cached entry replaces it, which is how a miss
            ' is detected below.
            Dim CacheItem As New CacheItem()

            CacheItem.ProcName = "usp_GetHaulierType"
            CacheItem.RootName = "HaulierType"
            CacheItem.RootDisplayName = "HaulierType"
            Dim exceptionMessage As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Runs once per entry present at the start, putting back only unexpired entries so
                ' that expired ones are dropped.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Any live entry fits because there is no key, so only the first in descending
                ' expiry order is used.
                For Each item As CacheItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    CacheItem = item ' use the most recent item
                    Exit For
                Next

                If CacheItem.MasterData Is Nothing Then

                    ' Populate the CacheItem...

                    CacheItem.CacheItemID = DateTime.Now.Ticks

                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetHaulierType)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetHaulierType)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetHaulierType)

                    Dim cnCaller As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdp As New SqlDataAdapter
                    Dim dtCache As New DataTable
                    Dim queryStopWatch = DateTime.Now.Ticks

                    ' Always an empty list here, as the type defines no inputs.
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is raised as an exception so the Catch below records it
                        ' through Finalise.
                        If Not cnCaller.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnCaller.ConnectionError)
                        sqlCmd = New SqlCommand With {.Connection = cnCaller.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}

                        sqlCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray())
                        sqlAdp.SelectCommand = sqlCmd
                        dtCache.BeginLoadData()
                        sqlAdp.Fill(dtCache)
                        dtCache.EndLoadData()
                        Dim rowCount = dtCache.Rows.Count
                        ' When MaxRows is Nothing the comparison is not True and all rows are
                        ' kept; otherwise extra rows beyond the limit are dropped and IsMaxRows is
                        ' set.
                        If rowCount > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            dtCache = dtCache.AsEnumerable().Take(CacheItem.MaxRows.Value).CopyToDataTable()
                        End If
                        CacheItem.MasterData = dtCache
                        ' The entry is cached before Finalise, so later calls reuse it until it
                        ' expires.
                        CacheItemList.Add(CacheItem)
                        CacheItem.Finalise(exceptionMessage, queryStopWatch)

                    Catch sqlex As SqlException

                        ' Errors are recorded on the item rather than rethrown.
                        CacheItem.Finalise(exceptionMessage, queryStopWatch, Nothing, Nothing, sqlex)

                    Catch ex As Exception

                        CacheItem.Finalise(exceptionMessage, queryStopWatch, Nothing, ex)

                    Finally

                        ' The connection and adapter are released on both success and failure.
                        If cnCaller IsNot Nothing Then
                            cnCaller.CloseConn()
                        End If
                        cnCaller.Dispose()
                        sqlAdp.Dispose()

                    End Try

                    ' A failed load returns the uncached item so the caller can inspect Success.
                    If Not CacheItem.Success Then
                        Return CacheItem
                    End If

                End If

                If CacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                ' Returns the cached instance directly, with no copy or filtering.
                result = CacheItem

            Finally

                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

            Return result

        End Function

    End Class

End Namespace

' Runs the usp_GetCalcInStockAsset stored procedure and caches its rows in memory for this
' instance, in a thread-safe BlockingCollection. Get first drops expired entries. If one remains,
' it returns the cached item with the latest expiry. Otherwise it opens a connection with the
' stored credentials, fills a DataTable, cuts it to the configured row cap, caches the item and
' finalises it with any error. Hourglass and max-rows callbacks on the shared APSV helper run only
' when they are set.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Namespace Silos.CalcInStockAsset
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CalcInStockAsset"

    ''' <summary>
    ''' True only when exactly one cached item has the given ID, so no match and duplicate matches
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

        Get

            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1

        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose MasterData holds the rows, either from cache or from a new query.
    ''' A failed query is returned without being cached, so the next call tries again.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim result As New CacheItem With {.ProcName = "usp_GetCalcInStockAsset",
                                  .RootName = "CalcInStockAsset",
                                  .RootDisplayName = "CalcInStockAsset"}
        Dim ErrorMsg As String = Nothing

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try

            'EXPIRE ANY STALE CACHE RELATED TO THIS PROC
            Dim expiryCheck As DateTime = DateTime.Now
            Dim keptItems As New List(Of CacheItem)
            Dim takenItem As CacheItem = Nothing
            ' TryTake empties the collection one item at a time and survivors are added back
            ' after. An item whose expiry is at or before the moment captured above is discarded.
            While CacheItemList.TryTake(takenItem)

                If takenItem.ExpiryDateTime > expiryCheck Then keptItems.Add(takenItem)
            End While
            For Each item As CacheItem In keptItems
                CacheItemList.Add(item)
            Next

            'FIND ANY CACHE OF THIS PROC WITH TIME REMAINING BEFORE EXPIRY
            For Each item In (From i As CacheItem In CacheItemList Order By i.ExpiryDateTime Descending)

                ' Descending order puts the item with the most time left first. Any cached item
                ' replaces the fresh template and brings its MasterData, so the query below is
                ' skipped.
                result = item
                Exit For
            Next

            ' Reached on a cache miss, or when the chosen cached item has no data. Timeout, expiry
            ' minutes and row cap are per-proc settings looked up through the DBProcData enum.
            If result.MasterData Is Nothing Then

                ' The tick count also serves as the key that CacheExists looks up.
                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCalcInStockAsset)
                result.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCalcInStockAsset)
                result.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCalcInStockAsset)

                Dim d As New GALROREN.Common.DAL.Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                ' Holds DateTime ticks, not milliseconds, and is passed to Finalise as the start
                ' time.
                Dim StartMs As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on each read, so Parameters and the command get
                ' separate empty lists.
                result.Parameters = result.SQLParameters

                Try

                    If GALROREN.Common.Helpers.APSV.ShowDALHourGlass IsNot Nothing Then
                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass.Invoke()
                    End If

                    If d.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then

                        Throw New System.Exception(d.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = d.Conn,
                                                               .CommandType = System.Data.CommandType.StoredProcedure,
                                                               .CommandTimeout = result.QueryTimeout,
                                                               .CommandText = result.ProcName
                                                               }

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Extra rows are dropped and the item is flagged. With MaxRows 1000 and 1200
                    ' rows returned, IsMaxRows becomes True and only the first 1000 rows are kept.
                    If dt.Rows.Count > result.MaxRows Then

                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt

                    ' Added before Finalise, and any exception skips this line, so only a
                    ' successful fill reaches the cache.
                    CacheItemList.Add(result)

                    result.Finalise(ErrorMsg, StartMs, Nothing, Nothing, Nothing, False)

                Catch sexc As Microsoft.Data.SqlClient.SqlException

                    ' SQL errors and other errors go into different Finalise arguments.
                    result.Finalise(ErrorMsg, StartMs, Nothing, Nothing, sexc, False)

                Catch ex As Exception

                    result.Finalise(ErrorMsg, StartMs, Nothing, ex, Nothing, False)

                Finally

                    If d IsNot Nothing Then d.CloseConn()
                    d.Dispose()
                    da.Dispose()
                End Try

                ' A failed query returns at once and skips the max-rows handler.
                If Not result.Success Then

                    Return result
                End If
            End If

            ' Cache hits also pass through here, so a truncated cached result fires the handler on
            ' every read.
            If result.IsMaxRows Then

                If GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows IsNot Nothing Then
                    GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows.Invoke(result)
                End If
            End If

            Return result

        Finally

            ' Runs on every exit, including cache hits where no show callback was made.
            If GALROREN.Common.Helpers.APSV.HideDALHourGlass IsNot Nothing Then
                GALROREN.Common.Helpers.APSV.HideDALHourGlass.Invoke()
            End If
        End Try

    End Function

End Class

Public Class CacheExpiry


End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' A new empty list on every read, since the proc takes no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)

            Return result
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim result As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            result.AddRange(SQLParameters)

            Return result
        End Get
    End Property

End Class
End Namespace

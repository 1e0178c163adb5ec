Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace Silos.DBUser_SQLServerList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Thread-safe list of cached results. The expiry sweep in Get takes items from the front
        ''' and adds them back at the end, which relies on the default FIFO order of a
        ''' BlockingCollection created with no arguments.
        ''' </summary>
        Private _CacheItemList As BlockingCollection(Of CacheItem)
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
            Get
                Return _CacheItemList
            End Get
            Set
                _CacheItemList = Value
            End Set
        End Property

        Private _CacheName As String
        Friend Property CacheName() As String
            Get
                Return _CacheName
            End Get
            Set
                _CacheName = Value
            End Set
        End Property

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID. IDs come from Date.Now.Ticks
                ' in Get, so a duplicate ID would make this return False.
                Return ((From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "DBUser_SQLServerList"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a copy of the DBUser_SQLServerList data for the given flag. It drops expired
        ''' entries, reuses a compatible cached entry if there is one, and otherwise runs the stored
        ''' procedure and caches the result. In every case the caller gets an ApplyLinq copy, or the
        ''' failed item itself when the load fails.
        ''' </summary>
        Public Function [Get](Optional IsNotSystem As Boolean = False) As CacheItem
            ' This item is kept unless a cached entry replaces it. Its MasterData of Nothing is
            ' what marks a cache miss further down.
            Dim resultCacheItem As CacheItem = New CacheItem(IsNotSystem)
            resultCacheItem.ProcName = "usp_Permissions_GetDBUser_SQLServerList"
            resultCacheItem.RootName = "DBUser_SQLServerList"
            resultCacheItem.RootDisplayName = "DBUser_SQLServerList"
            Dim ErrMessage As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'clean cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'return cached if available
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.IsNotSystem, IsNotSystem) Then
                            resultCacheItem = item
                            Exit For
                        End If
                    ElseIf Not item.IsNotSystem OrElse item.IsNotSystem = IsNotSystem Then
                        resultCacheItem = item
                        Exit For
                    End If
                Next
                If resultCacheItem.MasterData Is Nothing Then
                    ' A tick-based ID, which CacheExists looks up later.
                    resultCacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are all read from the DataLayer settings for
                    ' this stored procedure.
                    resultCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)
                    resultCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)
                    resultCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_SQLServerList)
                    'Results of query
                    Dim conn As Framework.Connection = New Framework.Connection
                    Dim cmdSelect As SqlCommand
                    Dim da As SqlDataAdapter = New SqlDataAdapter
                    Dim dt As DataTable = New DataTable
                    Dim starttick As Long = System.DateTime.Now.Ticks
                    resultCacheItem.Parameters = resultCacheItem.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failure to open is turned into an exception so that it goes through
                        ' the general Catch and is recorded by Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        'Populate cmd
                        cmdSelect = New SqlCommand() With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultCacheItem.QueryTimeout,
                            .CommandText = resultCacheItem.ProcName
                        }
                        cmdSelect.Parameters.AddRange(resultCacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmdSelect
                        ' Notifications, index upkeep and constraints are suspended while Fill
                        ' loads the rows, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' For example, with MaxRows 500 and 520 rows returned, the item is flagged
                        ' and only the first 500 rows are kept. If MaxRows is 0, CopyToDataTable
                        ' gets an empty sequence and throws, and the general Catch handles it.
                        If dt.Rows.Count > resultCacheItem.MaxRows Then 'some records were thrown away
                            resultCacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultCacheItem.MaxRows).CopyToDataTable
                        End If
                        resultCacheItem.MasterData = dt
                        ' The item is added to the cache only after Fill succeeds. A failed load
                        ' therefore leaves nothing in the cache.
                        CacheItemList.Add(resultCacheItem)
                        resultCacheItem.Finalise(ErrMessage, starttick)
                    Catch ex As SqlException
                        resultCacheItem.Finalise(ErrMessage, starttick, sqlException:=ex)
                    Catch ex As Exception
                        resultCacheItem.Finalise(ErrMessage, starttick, exception:=ex)
                    Finally
                        ' The connection and the adapter are released on success and on failure.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed load returns the item itself, carrying the error from Finalise, and
                    ' skips the max-rows callback and the ApplyLinq copy.
                    If Not resultCacheItem.Success Then Return resultCacheItem
                End If
                ' The callback runs for truncated data whether it came from the cache or from a
                ' fresh load.
                If resultCacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(resultCacheItem)
                End If
                ' The caller gets a copy, so changes to the returned table do not reach the cached
                ' MasterData.
                Return resultCacheItem.ApplyLinq(IsNotSystem)
            Finally
                ' Runs on every return, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace

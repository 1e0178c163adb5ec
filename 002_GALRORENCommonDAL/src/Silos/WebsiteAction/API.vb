' Returns the rows of usp_System_GetWebsiteAction through a cache held by each API instance. Get
' removes expired entries from CacheItemList and serves the one with the latest expiry. Only when
' none remains does it run the procedure, cap the row count, cache the new item and finalise it.
' APSV callbacks surround this work.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.WebsiteAction
Public Class API
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WebsiteAction"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one cached item has the ID, so both zero matches and
    ''' duplicates give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get]() As CacheItem
        ' This empty item is replaced by a cached one if any survives the sweep. After that,
        ' MasterData Is Nothing means nothing was cached.
        Dim result As New CacheItem With {.ProcName = "usp_System_GetWebsiteAction",
                                          .RootName = "WebsiteAction",
                                          .RootDisplayName = "WebsiteAction"}

        Dim encryptedValues As String = Nothing
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' The count is read once, so each item present at the start is taken once. Unexpired
            ' items are added back and expired ones are dropped.
            For i As Integer = 1 To CacheItemList.Count
                Dim removeItem As CacheItem = Nothing
                If CacheItemList.TryTake(removeItem) AndAlso removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
            Next

            ' Takes the item with the latest ExpiryDateTime. If the list is empty, the loop body
            ' never runs.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                result = cachedItem
                Exit For
            Next
            If result.MasterData Is Nothing Then
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)
                Dim cn As New Connection
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim beforeExec As Long = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    Dim cmd As New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim RowCount As Integer = dt.Rows.Count
                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept.
                    If RowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt
                    ' Only a fill that completed reaches this line, so a failed query is never
                    ' added to the cache.
                    CacheItemList.Add(result)
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlException
                    ' SqlException and other exceptions go into different Finalise argument slots.
                    ' Neither is rethrown here, so the caller learns of failure from
                    ' result.Success.
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(encryptedValues, beforeExec, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try
                ' A failed load returns at once and skips the max-rows callback.
                If Not result.Success Then Return result
            End If

            ' This also runs on cache hits, so a capped item fires the handler each time it is
            ' served.
            If result.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(result)
            End If

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function


End Class
End Namespace

' Loads usp_GetYNAnswer_PassFail results through a cache that belongs to each API instance. Get
' first discards expired items in CacheItemList, then hands back the one with the furthest expiry.
' Only with nothing cached does it call the procedure, trim the rows to MaxRows, add the item to
' the cache and finalise it. APSV delegates wrap these steps.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.YNAnswer_PassFail
Public Class API
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "YNAnswer_PassFail"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns True only for exactly one match, so duplicate IDs give False, just as a missing ID
    ''' does.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get]() As CacheItem
        ' If the sweep leaves no cached item, this new item stays in place with MasterData Nothing
        ' and triggers the query below.
        Dim result As New CacheItem With {.ProcName = "usp_GetYNAnswer_PassFail",
                                          .RootName = "YNAnswer_PassFail",
                                          .RootDisplayName = "YNAnswer_PassFail"}

        Dim encryptedValues As String = Nothing
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' The loop bound is fixed at the starting count, so every original item is taken
            ' exactly once. Expired items are dropped and the rest are re-added.
            For i As Integer = 1 To CacheItemList.Count
                Dim removeItem As CacheItem = Nothing
                If CacheItemList.TryTake(removeItem) AndAlso removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
            Next

            ' Chooses the cached item whose ExpiryDateTime is latest. An empty list leaves result
            ' unchanged.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                result = cachedItem
                Exit For
            Next
            If result.MasterData Is Nothing Then
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetYNAnswer_PassFail)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetYNAnswer_PassFail)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetYNAnswer_PassFail)
                Dim cn As New Connection
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim beforeExec As Long = Date.Now.Ticks
                ' SQLParameters is always empty here, so the procedure runs without arguments.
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
                    ' With MaxRows 200 and 250 rows fetched, IsMaxRows is set and the first 200
                    ' rows are kept.
                    If RowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt
                    ' Only reached after a fill that completed, so a failed call never enters the
                    ' cache.
                    CacheItemList.Add(result)
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlException
                    ' Each exception kind is passed in its own Finalise slot and not rethrown
                    ' here, so result.Success carries the outcome.
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    result.Finalise(encryptedValues, beforeExec, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try
                ' On failure, Get returns before the max-rows callback.
                If Not result.Success Then Return result
            End If

            ' Cache hits reach this too, so a capped item triggers the handler every time it is
            ' returned.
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

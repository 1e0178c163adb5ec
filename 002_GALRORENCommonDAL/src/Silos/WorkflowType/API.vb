' Serves the rows of usp_GetWorkflowType from a cache owned by each API instance. Get clears
' expired entries out of CacheItemList and returns the entry that expires last. If the list is
' empty, it queries the database, limits the rows to MaxRows, stores the item and calls Finalise.
' APSV hooks show and hide an hourglass and report capped results.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.WorkflowType
Public Class API
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WorkflowType"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns False both when no item has this ID and when more than one does.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get]() As CacheItem
        Dim result As New CacheItem With {.ProcName = "usp_GetWorkflowType",
                                          .RootName = "WorkflowType",
                                          .RootDisplayName = "WorkflowType"}

        Dim encryptedValues As String = Nothing
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            ' Each item in the list at the start is taken once; only those whose expiry is still
            ' ahead are added back.
            For i As Integer = 1 To CacheItemList.Count
                Dim removeItem As CacheItem = Nothing
                If CacheItemList.TryTake(removeItem) AndAlso removeItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeItem)
            Next

            ' Stops after the first item in descending expiry order, which is the newest surviving
            ' entry.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                result = cachedItem
                Exit For
            Next
            If result.MasterData Is Nothing Then
                ' Current ticks become this item's ID, the value CacheExists looks for.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWorkflowType)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWorkflowType)
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWorkflowType)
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
                    ' Timeout, expiry minutes and row cap all come from DataLayer lookups keyed by
                    ' the procedure's enum entry.
                    Dim cmd As New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim RowCount As Integer = dt.Rows.Count
                    ' With MaxRows 100 and 130 rows, IsMaxRows becomes True and the table keeps
                    ' rows 1 to 100.
                    If RowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt
                    ' Caching happens only after a fill has completed, so errors leave the list
                    ' unchanged.
                    CacheItemList.Add(result)
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlException
                    result.Finalise(encryptedValues, beforeExec, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    ' A general exception goes in the fourth Finalise slot and a SqlException in
                    ' the fifth. Neither is rethrown here.
                    result.Finalise(encryptedValues, beforeExec, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try
                If Not result.Success Then Return result
            End If

            ' Also reached on cache hits, so a capped cached item fires the handler again.
            If result.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(result)
            End If

            Return result
        Finally
            ' Runs on every return path, cache hits included.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function


End Class
End Namespace

' Serves the rows of the action-text procedure through an in-memory cache keyed by three optional
' filters: client, asset model and asset type. Each Get call first drops expired entries from the
' shared list, then looks for a cached item whose filters all match exactly. Only if none matches
' does it open a connection, run the procedure, cut the rows down to the configured cap and add
' the filled item to the list. The list belongs to the API instance, so every Get on that object
' shares and changes it. Hourglass callbacks bracket the work, and the hide callback runs in an
' outer Finally.
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatAssetActionText
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_RepatAssetActionText"
    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID; no match or duplicates give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal FilterAssetModelID As Integer? = Nothing, Optional ByVal FilterAssetTypeID As Integer? = Nothing) As CacheItem

        Dim result As New CacheItem(ClientID, FilterAssetModelID, FilterAssetTypeID)
        result.ProcName = "usp_GetSalesOrderLine_RepatAssetActionText"
        result.RootName = "SalesOrderLine_RepatAssetActionText"
        result.RootDisplayName = "SalesOrderLine_RepatAssetActionText"

        Dim resultSpecified As String = Nothing

        ' The activity time is stamped on every call, cache hits included.
        APSV.LastActivityDateTime = System.DateTime.Now

        Try

            'Delete any expired items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Count is read once at loop start, so each item is taken once and re-added at the
                ' back only if it has not expired.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
            Next

            'Fetch the specific cache item if it exists
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    ' All three filters must match, so an entry cached for ClientID 5 with no
                    ' model filter does not serve a request for ClientID 5 with model 7.
                    If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse Not GeneralHelpers.ExactMatch(item.FilterAssetModelID, FilterAssetModelID) OrElse Not GeneralHelpers.ExactMatch(item.FilterAssetTypeID, FilterAssetTypeID) Then
                        Continue For
                    End If
                    result = item
                    Exit For
                Else
                    ' The newest-expiring entry whose three filters all match wins.
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.FilterAssetModelID, FilterAssetModelID) AndAlso GeneralHelpers.ExactMatch(item.FilterAssetTypeID, FilterAssetTypeID) Then
                        result = item
                        Exit For
                    End If
                End If
            Next

            'Load the data (if necessary)
            If result.MasterData Is Nothing Then
                ' Current ticks become the ID that CacheExists looks up.
                result.CacheItemID = System.DateTime.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionText)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionText)
                ' The row cap comes from the data layer per procedure and decides below whether
                ' IsMaxRows is set.
                result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetActionText)

                Dim conn As New Connection, cmd As SqlCommand, adp As New SqlDataAdapter, t As New DataTable
                Dim start As Long = System.DateTime.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised with the connection's error text and recorded by the
                    ' general Catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    ' A second read of SQLParameters builds a new list, separate from the one
                    ' stored in Parameters.
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    adp.SelectCommand = cmd

                    t.BeginLoadData()
                    adp.Fill(t)
                    t.EndLoadData()

                    ' With MaxRows 200 and 350 rows returned, only the first 200 rows are kept and
                    ' IsMaxRows is set; with MaxRows 0, CopyToDataTable throws on the empty
                    ' sequence and the general Catch records it.
                    If t.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        t = t.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = t
                    ' Only successful fills are cached; failures are returned without being
                    ' stored.
                    CacheItemList.Add(result)
                    result.Finalise(resultSpecified, start, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other exceptions go into different Finalise arguments.
                    result.Finalise(resultSpecified, start, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(resultSpecified, start, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adp.Dispose()
                End Try
                ' A failed load returns early, skipping the max-rows handler.
                If Not result.Success Then
                    Return result
                End If
            End If

            'return the data
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
            [Get] = result

        Finally
            ' Hides the hourglass on every path, including cache hits where it was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

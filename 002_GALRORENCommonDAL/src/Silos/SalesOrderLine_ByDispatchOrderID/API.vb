' Serves sales-order-line rows by dispatch order from an in-memory cache and queries the database
' only when no cached item can answer the request. Get first drops expired items, then searches
' the rest, newest expiry first, for an item with the same four IDs or, if untruncated, a broader
' set that can be filtered down. On a miss it runs the stored procedure, caps the rows at the
' configured maximum, stores the new item and records the outcome through Finalise. The returned
' item is a filtered copy made by ApplyLinq, except when a fetch fails.
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_ByDispatchOrderID

Public Class API

    ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ByDispatchOrderID"

    Public Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries the id. CacheItemID values come from
            ' DateTime.Now.Ticks when an item is fetched.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional AssetTypeID As Integer? = Nothing, Optional DispatchOrderID As Integer? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional DispatchApprovedStatusID As Integer? = Nothing) As CacheItem
        Dim cr As CacheItem
        Dim cacheError As String = Nothing

        Dim i As New CacheItem(AssetTypeID, DispatchOrderID, AssetModelID, DispatchApprovedStatusID)
        i.ProcName = "usp_GetSalesOrderLine_ByDispatchOrderID"
        i.RootName = "SalesOrderLine_ByDispatchOrderID"
        i.RootDisplayName = "SalesOrderLine_ByDispatchOrderID"

        GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
        Try
            'remove expired items
            For n As Integer = 1 To CacheItemList.Count
                Dim deleteCR As CacheItem = Nothing
                ' Each item is taken once and added back only if it has not expired. The count is
                ' read once before the loop, and a default BlockingCollection is first-in
                ' first-out, so re-added items go to the back and are not visited again.
                If CacheItemList.TryTake(deleteCR) AndAlso deleteCR.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(deleteCR)
            Next

            For Each xR In From item In CacheItemList Order By item.ExpiryDateTime Descending

                'search for maxrow match
                If xR.IsMaxRows Then
                    'we need to match paramaters for all MaxRows fetched types
                    If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.AssetTypeID, AssetTypeID) OrElse Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.DispatchOrderID, DispatchOrderID) OrElse Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.AssetModelID, AssetModelID) OrElse Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.DispatchApprovedStatusID, DispatchApprovedStatusID) Then
                        ' A truncated item may lack rows the request needs, so it is reused only
                        ' when all four IDs pass ExactMatch.
                        Continue For
                    Else
                        i = xR
                        Exit For
                    End If
                Else
                    'check for linq only match
                    If (xR.AssetTypeID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.AssetTypeID, AssetTypeID)) AndAlso (GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.DispatchOrderID, DispatchOrderID)) AndAlso (xR.AssetModelID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.AssetModelID, AssetModelID)) AndAlso (xR.DispatchApprovedStatusID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(xR.DispatchApprovedStatusID, DispatchApprovedStatusID)) Then
                        ' A complete item is reusable when DispatchOrderID matches and each other
                        ' stored ID is Nothing or matches. For example, an item cached with only
                        ' DispatchOrderID 7 serves a request for order 7 with AssetTypeID 3, and
                        ' ApplyLinq then narrows it.
                        i = xR
                        Exit For
                    End If
                End If

            Next

            ' Only the newly built item lacks MasterData, so this is the cache-miss path. A
            ' matched item skips the fetch.
            If i.MasterData Is Nothing Then
                'cache item not found, fetch new, update before appending
                i.CacheItemID = DateTime.Now.Ticks
                i.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchOrderID)
                i.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchOrderID)
                i.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ByDispatchOrderID)

                Dim cn As New Framework.Connection
                Dim sqlCmd As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDa As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dT As New DataTable
                Dim dC As Long = DateTime.Now.Ticks

                i.Parameters = i.SQLParameters

                Try

                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    'open connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)

                    sqlCmd = New Microsoft.Data.SqlClient.SqlCommand
                    sqlCmd.Connection = cn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = i.QueryTimeout
                    sqlCmd.CommandText = i.ProcName
                    sqlCmd.Parameters.AddRange(i.SQLParameters.ToArray)
                    sqlDa.SelectCommand = sqlCmd

                    dT.BeginLoadData()
                    sqlDa.Fill(dT)
                    dT.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
                    ' 500 rows are kept. From then on the item is reused only for exact matches.
                    If dT.Rows.Count > i.MaxRows Then
                        i.IsMaxRows = True
                        dT = (From r As DataRow In dT).Take(CInt(i.MaxRows)).CopyToDataTable
                    End If
                    i.MasterData = dT

                    ' The item is cached before Finalise runs. Any exception, including a failed
                    ' connection, goes to Finalise instead of being thrown, and the outcome is
                    ' read back from Success below.
                    CacheItemList.Add(i)
                    i.Finalise(cacheError, dC)

                Catch sqlEx As Microsoft.Data.SqlClient.SqlException
                    i.Finalise(cacheError, dC, , , sqlEx)
                Catch ex As Exception
                    i.Finalise(cacheError, dC, , ex)
                Finally
                    If Not cn Is Nothing Then cn.CloseConn()
                    cn.Dispose()
                    sqlDa.Dispose()
                End Try

                If Not i.Success Then
                    'return the cacheitem with master data not set
                    Return i
                End If
            End If

            If i.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(i)
            End If

            'apply linq filtering
            cr = i.ApplyLinq(AssetTypeID, AssetModelID, DispatchApprovedStatusID)

        Finally
            ' Runs on every path, including cache hits and the early return after a failed fetch.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

        Return cr
    End Function

End Class

Public Class CacheExpiry

End Class

End Namespace

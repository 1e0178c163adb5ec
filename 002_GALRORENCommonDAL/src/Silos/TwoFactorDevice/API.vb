' Serves two-factor device rows with an in-memory cache keyed on DBUserID and DeviceName. Get
' builds a request item, drops expired entries, and searches the rest newest-expiry first for a
' match. Only on a miss does it run the stored procedure, cap the rows at MaxRows and add the new
' item to CacheItemList. That list is Friend so the overnight CacheExpiry can empty it, forcing
' the next Get back to the database. The APSV hooks show and hide a busy indicator and report
' truncated results.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.TwoFactorDevice


Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Thread-safe shared cache. Get adds only successfully loaded items to it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TwoFactorDevice"

    ' This routine is used by other API's to determine if the cache is available for use.
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item)
                                            Return item.CacheItemID = id
                                        End Function).Count = 1)
        End Get
    End Property

    Public Function [Get](
Optional DBUserID As Integer? = Nothing,
Optional DeviceName As String = Nothing
 ) As CacheItem

        Dim cacheItem As New CacheItem(DBUserID,
DeviceName
)
        With cacheItem
            .ProcName = "usp_Permissions_GetTwoFactorDevice"
            .RootName = "TwoFactorDevice"
            .RootDisplayName = "TwoFactorDevice"
        End With

        Dim proc As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now()
        Try
            ' Remove expired cache.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now() Then CacheItemList.Add(item)
            Next

            ' Newest expiry first, so the most recently loaded matching entry wins.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci)
                                                                              Return ci.ExpiryDateTime
                                                                          End Function)

                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) AndAlso
                    GeneralHelpers.ExactMatch(item.DeviceName, DeviceName) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    ' Here DeviceName uses VB string equality, under which Nothing and "" compare
                    ' equal. Truncated items instead require ExactMatch on both keys.
                    If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) AndAlso
                item.DeviceName = DeviceName Then
                        cacheItem = item
                        Exit For
                    End If
                End If
            Next

            ' Still no data means no cached item matched, so query the database.
            If cacheItem.MasterData Is Nothing Then
                cacheItem.CacheItemID = DateTime.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetTwoFactorDevice)


                Dim cn As New Framework.Connection
                Dim cm As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now().Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed connection becomes an exception, which the general Catch passes to
                    ' Finalise.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                    cm = New SqlCommand With
                    {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }

                    cm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cm

                    ' Suspends notifications and constraint checks while Fill loads the rows.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, MaxRows 500 and 620 rows returned keeps the first 500 and marks
                    ' the item truncated.
                    If dt.Rows.Count > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    cacheItem.MasterData = dt
                    ' The item is cached only when loading succeeds, so a failed call is retried
                    ' from the database next time.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(proc, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in a different Finalise argument from other exceptions.
                    cacheItem.Finalise(proc, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(proc, startTicks, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' Failed results return here, skipping the max-rows handler.
                If Not cacheItem.Success Then Return cacheItem
            End If

            ' Also fires for cached truncated items, so every caller is told the data was capped.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem
        Finally
            ' Runs on every exit, including cache hits that never showed the indicator.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class


End Namespace

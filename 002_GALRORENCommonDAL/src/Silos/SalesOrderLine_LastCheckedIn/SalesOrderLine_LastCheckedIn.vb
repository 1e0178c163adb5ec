' Loads and caches the result of one parameterless stored procedure. Get first drops expired items
' from CacheItemList, then reuses the item with the latest expiry. Only when that yields no data
' does it open a connection, fill a table, cap it at MaxRows and add the new item to the list.
' Every caller of the same API instance shares the list, and the hourglass hide callback runs on
' each exit from Get.
Imports GALROREN.Common.DAL.Framework
Namespace Silos.SalesOrderLine_LastCheckedIn
Public Class API

#Region "Fields"

    ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Core"

    ''' <summary>
    ''' Holds the loaded items; Get takes each item out and re-adds it while purging, and reads the
    ''' list to pick an item.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_LastCheckedIn"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Default indexer, so api(id) is True only when exactly one cached item has that CacheItemID;
    ''' no match or duplicate matches give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Function [Get]() As CacheItem

        Dim IC As New CacheItem
        IC.ProcName = "usp_GetSalesOrderLine_LastCheckedIn"
        IC.RootName = "SalesOrderLine_LastCheckedIn"
        IC.RootDisplayName = "SalesOrderLine_LastCheckedIn"

        Dim userName As String = Nothing

        ' Recorded on every call, including calls answered from the cache.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try

            'If the cache is out of date, clear these cache items (from all users)
            For i As Integer = 1 To CacheItemList.Count
                Dim instance As CacheItem = Nothing
                ' Each pass takes one item and re-adds it only if it has not expired. The loop
                ' count is fixed at the start, so with three items three are examined and expired
                ' ones are left out.
                If CacheItemList.TryTake(instance) AndAlso instance.ExpiryDateTime > Date.Now Then CacheItemList.Add(instance)
            Next

            'Get the latest cache item
            For Each instance In (From item In CacheItemList
                                  Order By item.ExpiryDateTime Descending)
                ' Ordering by ExpiryDateTime descending means that of items expiring at 10:05 and
                ' 10:20, the 10:20 one is returned in place of the item built above.
                IC = instance
                Exit For
            Next

            'If there's no in-date cache then get new data from source
            If IC.MasterData Is Nothing Then

                ' The current time in ticks becomes the new item's ID, which CacheExists looks up.
                IC.CacheItemID = Date.Now.Ticks
                IC.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LastCheckedIn)
                IC.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LastCheckedIn)
                IC.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LastCheckedIn)

                Dim C As New Connection
                Dim SDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim CMD As Microsoft.Data.SqlClient.SqlCommand = Nothing
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                IC.Parameters = IC.SQLParameters

                Try
                    ' Shown only on the database path; the outer Finally hides it on every path.
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                    If C.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(C.ConnectionError)
                    End If

                    CMD = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = C.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = IC.QueryTimeout, .CommandText = IC.ProcName}
                    CMD.Parameters.AddRange(IC.SQLParameters.ToArray)

                    SDA.SelectCommand = CMD
                    dt.BeginLoadData()
                    SDA.Fill(dt)
                    dt.EndLoadData()

                    Dim RecordCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only
                    ' the first 500 rows are kept.
                    If RecordCount > IC.MaxRows Then
                        IC.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(IC.MaxRows).CopyToDataTable
                    End If

                    IC.MasterData = dt

                    ' The item joins the cache only after a successful fill; failures reach
                    ' Finalise through the Catch blocks and are never added.
                    CacheItemList.Add(IC)
                    IC.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As Microsoft.Data.SqlClient.SqlException
                    IC.Finalise(userName, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    IC.Finalise(userName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If Not C Is Nothing Then C.CloseConn()
                    C.Dispose()
                    SDA.Dispose()
                End Try

                ' A failed load returns at once, skipping the max-rows callback.
                If IC.Success = False Then
                    Return IC
                End If

            End If

            'Tell the caller that max rows was exceeded and that only part of the data will be viewable
            If IC.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(IC)
            End If

            Return IC

        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

    Public Sub New()
    End Sub

End Class
End Namespace

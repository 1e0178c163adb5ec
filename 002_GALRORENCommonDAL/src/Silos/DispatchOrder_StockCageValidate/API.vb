' Serves stock-cage validation queries for a dispatch order from an in-memory cache and runs the
' stored procedure only on a miss. Get purges expired items, then looks for a live item with the
' same order ID and location name. Otherwise it fills, caps at MaxRows, caches and finalises a new
' item. No row filtering follows, so a hit hands the caller the cached item object itself.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_StockCageValidate
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' True only when exactly one cached item has this id; duplicates give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim c = CacheItemList.Where(Function(item) item.CacheItemID = id)
            Return c.Count = 1
        End Get
    End Property
    ''' <summary>
    ''' Items are added only after a successful fill sets MasterData.
    ''' </summary>
    Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrder_StockCageValidate"
    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](
          Optional ByVal DispatchOrderID As Int32? = Nothing,
        Optional ByVal StockCageStockLocationName As String = Nothing
         ) As CacheItem

        Dim newCI = New CacheItem(DispatchOrderID, StockCageStockLocationName)

        newCI.ProcName = "usp_GetDispatchOrder_StockCageValidate"
        newCI.RootName = "DispatchOrder_StockCageValidate"
        newCI.RootDisplayName = "DispatchOrder_StockCageValidate"

        Dim UserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try
            ' The loop bound is read once, so each item is taken once and re-added only while
            ' unexpired.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated item is reused only when both values match exactly through
                ' ExactMatch.
                If item.IsMaxRows = True Then
                    If GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) = False OrElse GeneralHelpers.ExactMatch(item.StockCageStockLocationName, StockCageStockLocationName) = False Then
                        Continue For
                    End If
                    newCI = item
                    Exit For
                End If

                ' Other items match the order ID through ExactMatch but the name through plain VB
                ' =, under which Nothing and an empty string compare equal.
                If GeneralHelpers.ExactMatch(item.DispatchOrderID, DispatchOrderID) = True AndAlso item.StockCageStockLocationName = StockCageStockLocationName Then
                    newCI = item
                    Exit For
                End If


            Next

            ' The newly built item has no data, so Nothing here means no cached item was chosen.
            If newCI.MasterData Is Nothing Then


                ' Timeout, expiry minutes and row cap are looked up for this procedure from the
                ' data layer.
                newCI.CacheItemID = DateTime.Now.Ticks
                newCI.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_StockCageValidate)
                newCI.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_StockCageValidate)
                newCI.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_StockCageValidate)

                Dim Conn As New Connection
                Dim Cmd As SqlClient.SqlCommand
                Dim dataAdaptor As New SqlClient.SqlDataAdapter
                Dim dataTable As New DataTable

                Dim storedProcExecutionDateTime = DateTime.Now.Ticks
                newCI.Parameters = newCI.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) <> True Then
                        Throw New Exception(Conn.ConnectionError)
                    Else
                        Cmd = New SqlClient.SqlCommand
                        Cmd.Connection = Conn.Conn
                        Cmd.CommandType = CommandType.StoredProcedure
                        Cmd.CommandTimeout = newCI.QueryTimeout
                        Cmd.CommandText = newCI.ProcName
                        Cmd.Parameters.AddRange(newCI.SQLParameters.ToArray)
                        dataAdaptor.SelectCommand = Cmd
                        dataTable.BeginLoadData()
                        dataAdaptor.Fill(dataTable)
                        dataTable.EndLoadData()
                        Dim rowCount As Integer = dataTable.Rows.Count
                        ' Rows beyond MaxRows are dropped and the item is flagged. Example: a cap
                        ' of 200 with 230 rows returned keeps the first 200.
                        If rowCount > newCI.MaxRows Then
                            newCI.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(newCI.MaxRows).CopyToDataTable
                        End If
                        newCI.MasterData = dataTable
                        ' Failures skip this line and reach Finalise through a Catch, so they are
                        ' never cached.
                        CacheItemList.Add(newCI)
                        newCI.Finalise(UserName, storedProcExecutionDateTime, Nothing, Nothing, Nothing, False)
                    End If
                Catch sqlExp As SqlClient.SqlException
                    newCI.Finalise(UserName, storedProcExecutionDateTime, Nothing, Nothing, sqlExp, False)
                Catch exp As Exception
                    newCI.Finalise(UserName, storedProcExecutionDateTime, Nothing, exp, Nothing, False)
                Finally
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    dataAdaptor.Dispose()

                End Try
                ' A failed item returns before the max-rows handler.
                If newCI.Success = False Then
                    Return newCI
                End If
            End If
            If newCI.IsMaxRows = True Then
                APSV.HandleDALIsMaxRows?.Invoke(newCI)
            End If
            ' The cached object itself is returned, so later hits see any changes made to its
            ' MasterData.
            Return newCI
        Finally

            ' Runs on every exit, cache hits included.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace

' Serves dispatch-order simple-list queries from an in-memory cache and calls the stored procedure
' only when no live cached result can cover the request. Get first drops expired items from
' CacheItemList. It then scans the rest, latest expiry first, for an item whose rows are a
' superset of the request. On a miss it fills a DataTable, caps it at MaxRows, caches it and
' finalises it. Every successful result then passes through CacheItem.ApplyLinq, which narrows the
' rows to the requested client and open flag.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DispatchOrder_SimpleList
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' True only when exactly one cached item carries this id; no match and several matches both
    ''' give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim c = CacheItemList.Where(Function(item) item.CacheItemID = id)
            Return c.Count = 1
        End Get
    End Property
    ''' <summary>
    ''' Shared by all Get calls on this instance. Items are added only after MasterData is set, so a
    ''' cache hit always carries data.
    ''' </summary>
    Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrder_SimpleList"
    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](
          Optional ByVal ConsignmentClientID As Int32? = Nothing,
         Optional ByVal IsAllOpen As Boolean = Nothing,
         Optional ByVal DispatchLoadID As Int32? = Nothing
         ) As CacheItem

        Dim newCI = New CacheItem(ConsignmentClientID, IsAllOpen, DispatchLoadID)

        newCI.ProcName = "usp_GetDispatchOrder_SimpleList"
        newCI.RootName = "DispatchOrder_SimpleList"
        newCI.RootDisplayName = "DispatchOrder_SimpleList"

        Dim UserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try
            ' VB reads the loop bound once, so each item present at the start is taken once. It is
            ' re-added only while its ExpiryDateTime is still ahead of now, so expired items drop
            ' out here.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Latest expiry first, so the freshest covering item wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated result may lack rows a narrower query needs, so it is reused only
                ' when all three values match exactly.
                If item.IsMaxRows = True Then
                    If GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) = False OrElse GeneralHelpers.ExactMatch(item.IsAllOpen, IsAllOpen) = False OrElse GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID) = False Then
                        Continue For
                    End If
                    newCI = item
                    Exit For
                End If

                ' An unflagged item covers the request when its client is null (all clients) or
                ' the same, its IsAllOpen is False (all rows) or the same, and its load matches.
                ' Example: a cached (Nothing, False, 5) serves a request (12, True, 5), and
                ' ApplyLinq later keeps only client 12's open rows.
                If item.ConsignmentClientID IsNot Nothing = False OrElse GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) = True Then
                    If item.IsAllOpen = False OrElse item.IsAllOpen = IsAllOpen Then
                        If GeneralHelpers.ExactMatch(item.DispatchLoadID, DispatchLoadID) Then
                            newCI = item
                            Exit For
                        End If
                    End If

                End If

            Next

            ' The freshly built item has no MasterData, so Nothing here means no cached item was
            ' chosen.
            If newCI.MasterData Is Nothing Then


                ' The id is tick-based; two items created in the same tick share an id, and
                ' CacheExists then returns False for it.
                newCI.CacheItemID = DateTime.Now.Ticks
                newCI.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrder_SimpleList)
                newCI.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrder_SimpleList)
                newCI.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrder_SimpleList)

                Dim Conn As New Connection
                Dim Cmd As SqlClient.SqlCommand
                Dim dataAdaptor As New SqlClient.SqlDataAdapter
                Dim dataTable As New DataTable

                ' Captured before the query runs and passed to Finalise in every outcome.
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
                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and the item is flagged, which limits its later reuse to exact matches.
                        If rowCount > newCI.MaxRows Then
                            newCI.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(newCI.MaxRows).CopyToDataTable
                        End If
                        newCI.MasterData = dataTable
                        ' Only a successful fill reaches the cache. A failure goes to Finalise,
                        ' with the exception in the SQL or the general argument slot, and is not
                        ' cached.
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
                ' A failed item goes back unfiltered and skips the max-rows handler.
                If newCI.Success = False Then
                    Return newCI
                End If
            End If
            If newCI.IsMaxRows = True Then
                ' Raised for cached and fresh truncated results alike.
                APSV.HandleDALIsMaxRows?.Invoke(newCI)
            End If
            ' ApplyLinq builds a new item with new tables, so the caller never holds the cached
            ' DataTable.
            Return newCI.ApplyLinq(ConsignmentClientID, IsAllOpen)
        Finally

            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace

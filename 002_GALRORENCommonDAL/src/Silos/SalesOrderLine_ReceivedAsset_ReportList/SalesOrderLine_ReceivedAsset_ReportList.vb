' Runs stored procedure usp_GetSalesOrderLine_ReceivedAsset_ReportList for an optional
' SalesOrderID and keeps each result in an in-memory cache owned by the API instance. API.Get
' first drops expired entries from CacheItemList. It then reuses the latest-expiring entry whose
' SalesOrderID passes ExactMatch against the request, and queries the database only when no entry
' does. A fresh result is trimmed to MaxRows when it exceeds that limit, stored as the CacheItem's
' MasterData, added to the cache and finalised with timing or error details. CacheItem carries the
' filter value and builds the procedure's single parameter from it.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_ReceivedAsset_ReportList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every Get call on this instance shares this thread-safe collection; entries are taken and
    ''' re-added during expiry checks.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ReceivedAsset_ReportList"

    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID; no match, or two entries
    ''' sharing an ID, gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

        ' Starts as an empty item for this filter and is replaced by any cached match below; a
        ' MasterData of Nothing afterwards means no match was found.
        Dim newCacheItem As New CacheItem(SalesOrderID)
        newCacheItem.ProcName = "usp_GetSalesOrderLine_ReceivedAsset_ReportList"
        newCacheItem.RootName = "SalesOrderLine_ReceivedAsset_ReportList"
        newCacheItem.RootDisplayName = "SalesOrderLine_ReceivedAsset_ReportList"

        Dim infoMessage As String = Nothing

        ' Set before any cache or database work, so cache hits also count as activity.
        LastActivityDateTime = DateTime.Now

        Try
            ' Clear any Cache entries that have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop bound is read once, so each existing entry is taken once from the front
                ' of the underlying queue and added back at the end only while its ExpiryDateTime
                ' is still in the future; expired entries are dropped.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Descending expiry order means that, of several matching entries, the one expiring
            ' last is reused.
            For Each itm As CacheItem In From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending
                If itm.IsMaxRows Then
                    ' Both branches reuse an entry only when ExactMatch holds for its SalesOrderID
                    ' and the requested one, whether or not that entry was trimmed.
                    If Not ExactMatch(itm.SalesOrderID, SalesOrderID) Then Continue For
                    newCacheItem = itm
                    Exit For
                Else
                    If ExactMatch(itm.SalesOrderID, SalesOrderID) Then
                        newCacheItem = itm
                        Exit For
                    End If
                End If
            Next

            If newCacheItem.MasterData Is Nothing Then

                ' Current ticks give the entry the ID that CacheExists later looks up.
                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReceivedAsset_ReportList)
                newCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReceivedAsset_ReportList)
                newCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReceivedAsset_ReportList)

                Dim conn As New Connection
                Dim dbCmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                Dim startTicks As Long = DateTime.Now.Ticks

                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    dbCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = newCacheItem.QueryTimeout,
                        .CommandText = newCacheItem.ProcName}
                    ' SQLParameters builds a new list on every read, so the command gets its own
                    ' list rather than the one stored in Parameters.
                    dbCmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                    da.SelectCommand = dbCmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowsReturned As Integer = dt.Rows.Count

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                    ' and only the first 500 rows are kept; a MaxRows of Nothing trims nothing.
                    If newCacheItem.MaxRows IsNot Nothing AndAlso rowsReturned > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        dt = (From row As DataRow In dt Take newCacheItem.MaxRows).CopyToDataTable
                    End If

                    newCacheItem.MasterData = dt
                    ' Reached only after a successful fill, so failed reads are never cached.
                    CacheItemList.Add(newCacheItem)

                    newCacheItem.Finalise(infoMessage, startTicks, , , , False)

                Catch sqlEx As SqlClient.SqlException
                    ' Errors are recorded on the item through Finalise instead of being thrown to
                    ' the caller.
                    newCacheItem.Finalise(infoMessage, startTicks, , , sqlEx)
                Catch ex As Exception
                    newCacheItem.Finalise(infoMessage, startTicks, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item is returned uncached and without the max-rows callback.
                If Not newCacheItem.Success Then Return newCacheItem

            End If

            If newCacheItem.IsMaxRows Then
                ' Runs for trimmed results, whether they come from a cache hit or a new query.
                HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            Return newCacheItem
        Finally
            ' Hides the hourglass on every exit, including cache hits where it was never shown.
            HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub

    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, holding one Int input parameter named SalesOrderID that
    ''' carries the filter value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Return New List(Of SqlClient.SqlParameter) From {
            CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)}
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            ret.AddRange(SQLParameters)
            Return ret
        End Get
    End Property

End Class

End Namespace

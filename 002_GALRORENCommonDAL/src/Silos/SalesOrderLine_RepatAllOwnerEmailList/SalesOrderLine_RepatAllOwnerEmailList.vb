' Runs stored procedure usp_GetSalesOrderLine_RepatAllOwnerEmailList, which takes no parameters,
' and caches its result in memory on the API instance. API.Get drops expired entries from
' CacheItemList and then reuses the entry with the latest expiry, if any remains; with no filter,
' any cached result answers the call. Only when no entry remains does it query the database. It
' then trims the rows to MaxRows if they exceed it, stores them as MasterData, adds the item to
' the cache and finalises it with timing or error details. The show and hide hourglass callbacks
' bracket the work.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers


Namespace Silos.SalesOrderLine_RepatAllOwnerEmailList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Entries are added only after successful queries and are reused by every later Get on this
    ''' instance until they expire.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_RepatAllOwnerEmailList"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this CacheItemID; duplicates give False.
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get]() As CacheItem

        Dim newCacheItem As New CacheItem()
        newCacheItem.ProcName = "usp_GetSalesOrderLine_RepatAllOwnerEmailList"
        newCacheItem.RootName = "SalesOrderLine_RepatAllOwnerEmailList"
        newCacheItem.RootDisplayName = "SalesOrderLine_RepatAllOwnerEmailList"

        Dim infoMessage As String = Nothing

        ' Set before the cache check, so cache hits also count as activity.
        LastActivityDateTime = DateTime.Now

        Try
            ' Clear any Cache entries that have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop bound is read once, so each entry is taken once from the front and
                ' re-added at the back only while still unexpired.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            For Each itm As CacheItem In From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending
                ' No matching test is needed: the first entry in descending expiry order, the one
                ' expiring last, is taken.
                newCacheItem = itm
                Exit For
            Next

            ' Nothing here means the cache held no unexpired entry.
            If newCacheItem.MasterData Is Nothing Then

                newCacheItem.CacheItemID = DateTime.Now.Ticks
                newCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAllOwnerEmailList)
                newCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAllOwnerEmailList)
                newCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAllOwnerEmailList)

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
                    ' SQLParameters is empty, so the procedure is called without parameters.
                    dbCmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                    da.SelectCommand = dbCmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rowsReturned As Integer = dt.Rows.Count

                    If newCacheItem.MaxRows IsNot Nothing AndAlso rowsReturned > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        ' For example, with MaxRows 100 and 150 rows returned, IsMaxRows becomes
                        ' True and only the first 100 rows are kept.
                        dt = (From row As DataRow In dt Take newCacheItem.MaxRows).CopyToDataTable
                    End If

                    newCacheItem.MasterData = dt
                    ' Reached only after a successful fill, so failed reads are never cached.
                    CacheItemList.Add(newCacheItem)

                    newCacheItem.Finalise(infoMessage, startTicks, , , , False)

                Catch sqlEx As SqlClient.SqlException
                    ' Errors are stored on the item through Finalise rather than thrown to the
                    ' caller.
                    newCacheItem.Finalise(infoMessage, startTicks, , , sqlEx)
                Catch ex As Exception
                    newCacheItem.Finalise(infoMessage, startTicks, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item is returned uncached and skips the max-rows callback.
                If Not newCacheItem.Success Then Return newCacheItem

            End If

            If newCacheItem.IsMaxRows Then
                HandleDALIsMaxRows?.Invoke(newCacheItem)
            End If

            Return newCacheItem
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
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


    ''' <summary>
    ''' Returns a new, empty list on each read, since the procedure takes no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim ret As New List(Of SqlClient.SqlParameter)
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list with the same parameters as SQLParameters.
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

' Serves the check-in-area stock location rows for an optional LocationID. It reads them through
' the usp_GetStockLocation_CheckInArea stored procedure and keeps the results in an in-memory list
' of CacheItem objects. Get first resolves the web user's composite name, then drops expired
' entries and looks for a live entry whose LocationID matches. Only on a miss does it open a
' connection, fill a DataTable, trim it to the configured row limit and store it. Every path
' returns the CacheItem after Finalise records the outcome, and the hide-hourglass callback runs
' on every exit.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocation_CheckInArea
Public Class API

#Region " Properties "

    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " CacheItem functionality "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_CheckInArea"

    ''' <summary>
    ''' True only when exactly one entry carries the given CacheItemID, so an absent id and a
    ''' duplicated one both yield False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Constructors "

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Methods "

    Public Function [Get](Optional LocationID? As Integer = Nothing,
                          Optional WebUID? As Integer = Nothing) As CacheItem

        Dim cache As New CacheItem(LocationID)
        cache.ProcName = "usp_GetStockLocation_CheckInArea"
        cache.RootName = "StockLocation_CheckInArea"
        cache.RootDisplayName = "StockLocation_CheckInArea"

        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' In web mode, a caller without a WebUID gets an item that is finalised at once, and
            ' no query is run.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then

                cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cache

            End If

            If WebUID.HasValue Then

                Dim userCache As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not userCache.Success Then

                    cache.Finalise(compositeUserName, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cache

                End If

                ' The composite user name comes from the first row of the user lookup and is
                ' passed to every later Finalise call.
                compositeUserName = userCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            '  Retrieve from cache.

            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Each entry is visited once: it is taken out and put back only if it has not
                ' expired, so expired entries drop out. With the default queue backing, re-added
                ' items go to the end and are not visited again.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Entries are searched newest expiry first, so when several live entries match the
            ' same LocationID the freshest one is reused.
            For Each item In (From galrorenItem In CacheItemList Order By galrorenItem.ExpiryDateTime Descending)

                If item.IsMaxRows Then

                    If Not item.LocationID.ExactMatch(LocationID) Then Continue For
                    cache = item
                    Exit For

                End If

                If item.LocationID.ExactMatch(LocationID) Then
                    cache = item
                    Exit For
                End If

            Next

            ' A fresh CacheItem has no MasterData, so this branch runs only on a cache miss.
            If cache.MasterData Is Nothing Then

                cache.CacheItemID = Date.Now.Ticks
                cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_CheckInArea)
                cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_CheckInArea)
                cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_CheckInArea)

                Dim conn As Connection = New Connection()
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim start As Long = Date.Now.Ticks

                ' SQLParameters builds new SqlParameter objects on each access, so the stored list
                ' and the command's list never share a parameter that a second collection would
                ' reject.
                cache.Parameters = cache.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = cache.QueryTimeout,
                                               .CommandText = cache.ProcName}

                    cmd.Parameters.AddRange(cache.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the
                    ' first 500 rows are kept. If MaxRows is Nothing, the comparison gives Nothing
                    ' and nothing is trimmed.
                    If dt.Rows.Count > cache.MaxRows Then

                        cache.IsMaxRows = True
                        dt = (From row In dt Take cache.MaxRows.Value).CopyToDataTable

                    End If

                    cache.MasterData = dt

                    ' Only a successful fill reaches this Add, while a failed query is finalised
                    ' in the catch blocks and never cached.
                    CacheItemList.Add(cache)
                    cache.Finalise(compositeUserName, start, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException

                    cache.Finalise(compositeUserName, start, Nothing, Nothing, sqlex, False)

                Catch ex As Exception

                    cache.Finalise(compositeUserName, start, Nothing, ex, Nothing, False)

                Finally

                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()

                End Try

                If Not cache.Success Then

                    Return cache

                End If

            End If

            ' This also fires for a cache hit whose stored data was trimmed.
            If cache.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cache)

            Return cache

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace

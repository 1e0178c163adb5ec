' Serves the stocktake status lookup from an in-memory cache and runs the usp_GetStocktakeStatus
' stored procedure only when nothing live is cached. Each Get call first purges expired entries,
' then reuses the entry with the latest expiry. On a miss it reads timeout, expiry and row-cap
' settings from APSV.DataLayer, fills a table, caps its rows and adds the result to CacheItemList.
' The APSV hourglass callbacks bracket the work, and the hide call sits in an outer Finally.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq

Namespace Silos.StocktakeStatus
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#Region "Caching"

    ''' <summary>
    ''' Shared by every call on this instance; with its default queue backing, items leave from the
    ''' front and are re-added at the back.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeStatus"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has the given tick-based id, so zero or duplicate
            ' matches both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

    Public Function [Get]() As CacheItem

        Dim itemResult As CacheItem = New CacheItem
        itemResult.ProcName = "usp_GetStocktakeStatus"
        itemResult.RootName = "StocktakeStatus"
        itemResult.RootDisplayName = "StocktakeStatus"
        Dim currentControl As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try ' Ensure that the hourglass is hidden...

            ' Remove all expired cache items...

            For i As Integer = 1 To Me.CacheItemList.Count
                ' Runs once per item counted at the start: each item is taken and put back only if
                ' it has not expired. Example: three items with one expired leave two.
                Dim expiredItem As CacheItem = Nothing
                If Me.CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(expiredItem)
            Next

            ' Get the item from the cache...

            For Each cachedItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Newest expiry comes first, so the latest fetch wins; with no entries the new
                ' item keeps MasterData as Nothing and a fetch follows.
                itemResult = cachedItem
                Exit For
            Next

            ' If there is no cache item, go get it...

            If itemResult.MasterData Is Nothing Then

                ' Set the default itemResult properites...

                itemResult.CacheItemID = Date.Now.Ticks
                itemResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStatus)
                itemResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStatus)
                itemResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStatus)

                Dim connection As New Connection
                Dim command As SqlCommand
                Dim da As SqlDataAdapter = New SqlDataAdapter
                Dim dt As DataTable = New DataTable
                Dim sqlDuration As Long = Date.Now.Ticks
                itemResult.Parameters = itemResult.SQLParameters

                Try

                    ' Open up the database connection...

                    APSV.ShowDALHourGlass?.Invoke()
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    ' Create the command object...

                    command = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = itemResult.QueryTimeout,
                        .CommandText = itemResult.ProcName
                    }

                    command.Parameters.AddRange(itemResult.SQLParameters.ToArray)

                    ' Fill the data table...

                    da.SelectCommand = command

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Set IsMaxRows if we have returned the maximum number of rows...

                    Dim count As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 503 rows read, the first 500 are kept and
                    ' IsMaxRows is True, while exactly 500 rows leave the flag False.
                    If count > itemResult.MaxRows Then
                        itemResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(itemResult.MaxRows).CopyToDataTable
                    End If

                    ' Set the MasterData result...

                    itemResult.MasterData = dt

                    ' Add the item to the cache...

                    Me.CacheItemList.Add(itemResult)

                    ' The item is cached before Finalise and only on this success path, so a fetch
                    ' that throws leaves no entry.
                    itemResult.Finalise(currentControl,
                                        sqlDuration)

                Catch exSql As SqlException

                    itemResult.Finalise(currentControl,
                                        sqlDuration,
                                        , , exSql)

                Catch ex As Exception

                    itemResult.Finalise(currentControl,
                                        sqlDuration,
                                        , ex)

                Finally

                    If connection IsNot Nothing Then
                        connection.CloseConn()
                    End If
                    connection.Dispose()

                    da.Dispose()

                End Try

                ' A failed fetch returns here and skips the max-rows handler; the outer Finally
                ' still hides the hourglass.
                If Not itemResult.Success Then Return itemResult

            End If

            ' Cache hits pass through here too, so a truncated cached result raises the handler on
            ' every call that returns it.
            If itemResult.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(itemResult)
            End If

            Return itemResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

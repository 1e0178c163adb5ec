' Loads the destruction permit table through a stored procedure and keeps the results in an
' in-memory cache, so repeat calls can reuse rows that have not yet expired. Get first drops
' expired items from the cache and then takes the item with the latest expiry. Only when the cache
' has nothing does it query the database, using the timeout, expiry and row cap that
' APSV.DataLayer gives for this procedure. It caps the rows, adds the new item to the cache and
' finalises it. APSV callbacks show and hide a busy indicator and receive any item whose rows were
' capped.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers


Namespace Silos.DestructionPermit
    Public Class API

        ''' <summary>
        ''' Shared by every Get call on this instance. BlockingCollection allows TryTake and Add to
        ''' run from several threads at once.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DestructionPermit"

        ''' <summary>
        ''' True only when exactly one cached item has the id, so two items with the same tick id
        ''' would give False.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem

            ' This default item has no MasterData. If the cache yields nothing, it becomes the
            ' item that is queried and filled.
            Dim cacheItem As New CacheItem() With {
                .ProcName = "usp_GetDestructionPermit",
                .RootName = "DestructionPermit",
                .RootDisplayName = "DestructionPermit"
            }

            Dim msg As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                ' The loop count is read once, so each item present at the start is taken once. It
                ' is added back only if it has not expired. For example, with three items of which
                ' one has expired, two remain.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Only the first row of the descending order is used, which is the cached item
                ' that expires last.
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)

                    cacheItem = item

                    Exit For

                Next

                ' MasterData is still Nothing only when no cached item was found, so a database
                ' query is needed.
                If cacheItem.MasterData Is Nothing Then

                    ' Tick values make the id of each new item increase with time.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionPermit)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionPermit)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionPermit)

                    Dim Conn As New Connection

                    Dim sqlAdapter As New SqlDataAdapter
                    Dim sqlDataTable As New DataTable


                    Dim sqlCmd As SqlCommand

                    ' Start time of the query in ticks, which Finalise receives.
                    Dim SqlDateln As Long = Date.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an ordinary exception, which the general Catch
                        ' below passes to Finalise.
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        sqlCmd = New SqlCommand With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        ' SQLParameters builds a new list on each read, so these objects are not
                        ' the ones stored in Parameters.
                        sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        sqlAdapter.SelectCommand = sqlCmd

                        sqlDataTable.BeginLoadData()
                        sqlAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        Dim myMaxRows As Integer = sqlDataTable.Rows.Count
                        ' MaxRows is nullable. When it is Nothing, the comparison yields Nothing,
                        ' which If treats as False, so no cap is applied. For example, 1200 rows
                        ' with MaxRows 1000 sets IsMaxRows and keeps the first 1000.
                        If myMaxRows > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            sqlDataTable = sqlDataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = sqlDataTable

                        ' The item goes into the cache before Finalise is called.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(msg, SqlDateln, Nothing, Nothing, Nothing, False)

                    Catch ex As Microsoft.Data.SqlClient.SqlException

                        ' SqlException fills a different Finalise argument than other exceptions
                        ' do, which keeps database errors apart.
                        cacheItem.Finalise(msg, SqlDateln, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        cacheItem.Finalise(msg, SqlDateln, Nothing, ex, Nothing, False)

                    Finally

                        If Not Conn Is Nothing Then
                            Conn.CloseConn()
                        End If

                        Conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try

                    ' A failed query returns here, so the row-cap handler below is skipped.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' A cached item keeps its IsMaxRows flag, so the handler fires again each time
                ' that item is served from the cache.
                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally
                ' Hide runs on every exit, including cache hits, although Show is invoked only
                ' when a query runs.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace

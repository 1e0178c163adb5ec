' Returns the DBProcData rows, running usp_System_GetDBProcData only when no unexpired item is
' cached, and passes the optional ProcID to the result's ApplyLinq. Get removes expired items,
' takes the one expiring last and, on a miss, reads timeout, expiry minutes and row limit from
' APSV.DataLayer. It then fills and caps a DataTable over a Framework.Connection, caches the item
' and reports through Finalise. Errors go onto the returned item, not to the caller.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.DBProcData

Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Every Get on this instance reads and prunes this list; an item is added only after its
    ''' MasterData is filled.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBProcData"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts the items matching the id, a load-time tick value; it is True only for
            ' exactly one, so duplicates read as absent.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Function [Get](Optional ProcID As Integer? = Nothing) As CacheItem

        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim currentItem As CacheItem = New CacheItem With {
            .ProcName = "usp_System_GetDBProcData",
            .RootName = "DBProcData",
            .RootDisplayName = "DBProcData"
        }

        Dim sourceRoutineName As String = Nothing

        Try
            'Remove expired items from cache
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                ' Each of the Count items read at loop start is taken from the front and, if its
                ' expiry is still ahead, put back at the end.
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next

            'Get the DBProcData
            For Each cachedItem As CacheItem In From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending
                ' Only the first, longest-lived item is taken; if none is cached the new item
                ' above stays current.
                currentItem = cachedItem
                Exit For
            Next

            'Populate Cache if CacheItem Empty
            If currentItem.MasterData Is Nothing Then
                currentItem.CacheItemID = Date.Now.Ticks
                currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBProcData)
                currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBProcData)
                currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBProcData)

                Dim connection As New Framework.Connection
                Dim startTicks As Long = Date.Now.Ticks
                currentItem.Parameters = currentItem.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(connection.ConnectionError)
                    Else
                        cmd = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = currentItem.QueryTimeout,
                            .CommandText = currentItem.ProcName
                        }

                        cmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' For example, MaxRows 50 with 80 rows returned keeps rows 1 to 50 and
                        ' sets IsMaxRows.
                        If dt.Rows.Count > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable
                        End If
                        currentItem.MasterData = dt
                        CacheItemList.Add(currentItem)

                        currentItem.Finalise(sourceRoutineName, startTicks, Nothing, Nothing, Nothing, False)
                    End If
                Catch ex As SqlException
                    ' Finalise records SqlException and other exception types in separate
                    ' arguments; the item was not cached, so a later Get retries.
                    currentItem.Finalise(sourceRoutineName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    currentItem.Finalise(sourceRoutineName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                    da.Dispose()
                End Try

                ' A failed load is returned as is, without the max-rows callback or ApplyLinq.
                If currentItem.Success = False Then
                    Return currentItem
                End If
            End If

            ' IsMaxRows persists on the cached item, so the callback repeats on each hit serving
            ' capped rows.
            If currentItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(currentItem)

            ' ApplyLinq runs on fresh and cached items alike, so it receives ProcID on every
            ' successful call.
            Return currentItem.ApplyLinq(ProcID)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class



End Namespace

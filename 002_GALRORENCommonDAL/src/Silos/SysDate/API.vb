' Serves the system date from usp_System_GetSysDate through an in-memory cache that belongs to
' each API instance. Get first drops expired entries from CacheItemList. If any item remains, it
' returns the one with the latest expiry. Otherwise it runs the stored procedure with no
' parameters, applies the configured row cap, caches the table and finalises the item. No user or
' WebUID is involved, so every Finalise call gets Nothing as the user name.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SysDate

    Public Class API

        ''' <summary>
        ''' Used by OpenConn on each fetch from the database.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SysDate"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts matches, so a duplicated id reports False just as a missing one does.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem

            Dim ci As New CacheItem With {
                .ProcName = "usp_System_GetSysDate",
                .RootName = "SysDate",
                .RootDisplayName = "SysDate"
            }

            Dim userName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                'remove expired cacheitems
                For i As Integer = 1 To CacheItemList.Count
                    Dim CacheItem As CacheItem = Nothing
                    ' Take-and-re-add over Count passes drops expired items and keeps the rest;
                    ' with an empty cache the loop does not run.
                    If CacheItemList.TryTake(CacheItem) AndAlso CacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(CacheItem)
                Next

                'Get latest non-expired SysDate
                For Each item As CacheItem In From cached In CacheItemList Order By cached.ExpiryDateTime Descending
                    ci = item
                    ' The procedure takes no parameters, so any live item serves every caller; the
                    ' one with the latest expiry is chosen.
                    Exit For
                Next

                ' Only a freshly created item lacks MasterData, because cached items always get
                ' their table before being added.
                If ci.MasterData Is Nothing Then

                    ' The load time in ticks becomes the id checked by CacheExists.
                    ci.CacheItemID = Date.Now.Ticks
                    ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetSysDate)
                    ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetSysDate)
                    ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetSysDate)

                    'Fetch data from SQL
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    Dim startTime As Long = Date.Now.Ticks
                    ci.Parameters = ci.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception so the general Catch records the
                        ' connection error.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = ci.QueryTimeout,
                                .CommandText = ci.ProcName
                            }
                            cmd.Parameters.AddRange(ci.SQLParameters.ToArray) 'Add Stored Procedure Parameters

                            da.SelectCommand = cmd

                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            'check number of rows and truncate if necessary
                            Dim rowCount = dt.Rows.Count
                            ' Rows beyond MaxRows are dropped and IsMaxRows is set; for example
                            ' MaxRows 1 with 3 rows keeps the first row.
                            If rowCount > ci.MaxRows Then
                                ci.IsMaxRows = True
                                dt = (From row In dt).Take(ci.MaxRows).CopyToDataTable()
                            End If

                            'Store result in cache (by adding the entire CacheItem)
                            ci.MasterData = dt
                            ' Cached before Finalise, so later calls reuse this item until it
                            ' expires and is purged.
                            CacheItemList.Add(ci)
                            ci.Finalise(userName, startTime)

                        End If

                    Catch ex As SqlException

                        ' SQL errors go in the fifth Finalise argument, and other exceptions go in
                        ' the fourth.
                        ci.Finalise(userName, startTime, Nothing, Nothing, ex)

                    Catch ex As Exception

                        ci.Finalise(userName, startTime, Nothing, ex)

                    Finally

                        'close connnection
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' Failures return without invoking the max-rows callback.
                    If ci.Success = False Then Return ci

                End If

                If ci.IsMaxRows Then
                    ' Also reached on cache hits, since a cached item keeps its IsMaxRows flag.
                    APSV.HandleDALIsMaxRows?.Invoke(ci)
                End If

                Return ci

            Finally
                ' Hides the hourglass on every exit, even when a cached item was returned and the
                ' hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace

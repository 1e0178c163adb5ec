' Runs the stored procedure usp_System_GetConfig_UpdateScript and caches the returned table in
' memory for the lifetime of each API instance. A Get call sweeps out expired entries, reuses the
' surviving entry with the latest expiry, and otherwise queries the database with the timeout,
' expiry and row cap supplied by APSV.DataLayer. Only successful results are cached, while
' failures are still returned to the caller with their details set by Finalise. The procedure
' takes no parameters, and Fields holds the UPDATESCRIPT key.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Linq
Imports Microsoft.Data.SqlClient

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers

Namespace Silos.Config_UpdateScript


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' This collection holds the cached results between Get calls. Its default queue ordering
        ''' lets the sweep take each entry from the front and put live ones back at the end.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_UpdateScript"

        Public Function [Get]() As CacheItem

            Dim item As New CacheItem
            item.ProcName = "usp_System_GetConfig_UpdateScript"
            item.RootName = "Config_UpdateScript"
            item.RootDisplayName = "Config_UpdateScript"

            Dim exceptionErrorMessage As String = Nothing

            ' Activity is recorded before the cache is consulted, so hits count too.
            APSV.LastActivityDateTime = Now

            Try

                'remove all expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim removeitem As CacheItem = Nothing
                    ' The count is fixed when the loop starts, so each entry is examined once. An
                    ' entry whose ExpiryDateTime is not later than Now is not re-added and so
                    ' leaves the cache.
                    If CacheItemList.TryTake(removeitem) AndAlso removeitem.ExpiryDateTime > Now Then CacheItemList.Add(removeitem)
                Next

                'get the first matching item
                For Each item In (From cached As CacheItem In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' For Each assigns the existing item variable, so a hit replaces the new
                    ' request with the longest-lived cached entry. If nothing is cached, item
                    ' keeps its Nothing MasterData and the fetch below runs.
                    Exit For
                Next

                'no match
                If item.MasterData Is Nothing Then

                    ' The creation time in ticks serves as the entry id checked by CacheExists.
                    item.CacheItemID = Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_UpdateScript)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_UpdateScript)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_UpdateScript)

                    Dim conn As New Connection
                    Dim com As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStart As Long = Now.Ticks

                    ' Each read of SQLParameters returns a new, here empty, list, so the command
                    ' never shares parameter objects with this recorded copy.
                    item.Parameters = item.SQLParameters

                    Try

                        Call APSV.ShowDALHourGlass?.Invoke()

                        ' Throwing here turns a failed connection into the general Catch path, so
                        ' the error reaches Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        com = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

                        com.Parameters.AddRange(item.SQLParameters.ToArray)

                        da.SelectCommand = com

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count

                        ' If the cap is 200 and the procedure returns 350 rows, the table is cut
                        ' to its first 200 rows and flagged.
                        If item.MaxRows.HasValue AndAlso RowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                        End If

                        item.MasterData = dt
                        ' The entry becomes visible to later calls only after the fill succeeded.
                        CacheItemList.Add(item)

                        item.Finalise(exceptionErrorMessage, procStart)

                    Catch sqlex As SqlException
                        item.Finalise(exceptionErrorMessage, procStart, , , sqlex)
                    Catch ex As Exception
                        item.Finalise(exceptionErrorMessage, procStart, , ex)
                    Finally
                        ' The connection and adapter are released whether the query succeeded or
                        ' threw.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' On failure, the item carrying the error is returned before the row-cap
                    ' handler.
                    If item.Success = False Then
                        Return item
                    End If

                End If

                If item.IsMaxRows = True Then
                    APSV.HandleDALIsMaxRows?.Invoke(item)
                End If

                Return item

            Finally
                ' The hide callback fires on every path out of Get, even when nothing was fetched.
                Call APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Matches must be unique: a count of exactly one is required.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim sp As New List(Of SqlParameter)
                Return sp
            End Get
        End Property


        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim sp As New List(Of SqlParameter)
                sp.AddRange(Me.SQLParameters)
                Return sp
            End Get
        End Property

    End Class

    Public Module Fields
        Public UPDATESCRIPT As String = "UPDATESCRIPT"
    End Module

End Namespace

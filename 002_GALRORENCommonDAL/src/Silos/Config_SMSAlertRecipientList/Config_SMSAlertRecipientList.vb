' Fetches the SMS alert recipient configuration by running the stored procedure
' usp_System_GetConfig_SMSAlertRecipientList, and caches the resulting table in memory for each
' API instance. Each Get call first removes expired entries. It then returns the cached entry with
' the latest expiry, and runs the procedure only when nothing is left. Query timeout, expiry
' minutes and row cap come from APSV.DataLayer. The hourglass and the row-cap handler are raised
' through APSV callbacks. CacheItem supplies an empty parameter list, and Fields holds the
' DISPLAYNAME and EMAILADDRESS keys.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Linq
Imports Microsoft.Data.SqlClient

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers

Namespace Silos.Config_SMSAlertRecipientList


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' All Get calls on this instance share this collection. BlockingCollection queues by
        ''' default, which lets the expiry sweep below rotate through every entry exactly once.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_SMSAlertRecipientList"

        Public Function [Get]() As CacheItem

            Dim item As New CacheItem
            item.ProcName = "usp_System_GetConfig_SMSAlertRecipientList"
            item.RootName = "Config_SMSAlertRecipientList"
            item.RootDisplayName = "Config_SMSAlertRecipientList"

            Dim exceptionErrorMessage As String = Nothing

            ' This is stamped on every call, cache hits included.
            APSV.LastActivityDateTime = Now

            Try

                'remove all expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim removeitem As CacheItem = Nothing
                    ' The For bound is read once, so each entry present at the start is taken once
                    ' from the front and re-added at the back only if it has not expired. For
                    ' example, four entries with one expired leave three.
                    If CacheItemList.TryTake(removeitem) AndAlso removeitem.ExpiryDateTime > Now Then CacheItemList.Add(removeitem)
                Next

                'get the first matching item
                For Each item In (From cached As CacheItem In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' The loop reuses the outer item variable, so one pass sets item to the cached
                    ' entry that expires last. With an empty cache the loop never runs, and item
                    ' stays the new, unfetched CacheItem whose MasterData is Nothing.
                    Exit For
                Next

                'no match
                If item.MasterData Is Nothing Then

                    ' This runs only on a cache miss. The creation tick count becomes the id that
                    ' CacheExists looks up.
                    item.CacheItemID = Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_SMSAlertRecipientList)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_SMSAlertRecipientList)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_SMSAlertRecipientList)

                    Dim conn As New Connection
                    Dim com As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStart As Long = Now.Ticks

                    ' SQLParameters builds a new list on each read, so the list recorded here and
                    ' the one added to the command are separate objects. An SqlParameter cannot
                    ' belong to two collections.
                    item.Parameters = item.SQLParameters

                    Try

                        Call APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying the connection's error text,
                        ' so it is reported through Finalise like any other failure.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        com = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

                        com.Parameters.AddRange(item.SQLParameters.ToArray)

                        da.SelectCommand = com

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count

                        ' With MaxRows 500 and 620 rows returned, only the first 500 rows are kept
                        ' and IsMaxRows is set.
                        If item.MaxRows.HasValue AndAlso RowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                        End If

                        item.MasterData = dt
                        ' Only a successful fill is cached, so a failed query leaves the cache
                        ' untouched and the next call retries.
                        CacheItemList.Add(item)

                        item.Finalise(exceptionErrorMessage, procStart)

                    Catch sqlex As SqlException
                        item.Finalise(exceptionErrorMessage, procStart, , , sqlex)
                    Catch ex As Exception
                        item.Finalise(exceptionErrorMessage, procStart, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns here without raising the row-cap handler. The outer
                    ' Finally still hides the hourglass.
                    If item.Success = False Then
                        Return item
                    End If

                End If

                If item.IsMaxRows = True Then
                    APSV.HandleDALIsMaxRows?.Invoke(item)
                End If

                Return item

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                Call APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one cached entry carries the id. Zero entries, or
                ' two created in the same tick, give False.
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
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
    End Module

End Namespace

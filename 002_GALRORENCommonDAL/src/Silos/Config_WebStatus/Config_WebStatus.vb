' Fetches the web status configuration through usp_System_GetConfig_WebStatus, optionally for one
' WebUID, and caches each result in memory per API instance. When a WebUID is given, Get first
' resolves that user through the DBUser_DALSecurity silo and stops on failure. It then sweeps
' expired entries and reuses only a cached entry whose WebUID matches the request exactly. On a
' miss it runs the procedure with WebUID as its only parameter, caps the rows, caches a successful
' result and raises the row-cap handler when rows were dropped. CacheItem carries WebUID and
' builds the parameter list from it.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Linq
Imports Microsoft.Data.SqlClient

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers

Namespace Silos.Config_WebStatus


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_WebStatus"

        Public Function [Get](Optional WebUID As Integer? = Nothing) As CacheItem

            ' Storing the WebUID on the new item feeds both the procedure parameter and the cache
            ' match below.
            Dim item As New CacheItem(WebUID)
            item.ProcName = "usp_System_GetConfig_WebStatus"
            item.RootName = "Config_WebStatus"
            item.RootDisplayName = "Config_WebStatus"

            Dim exceptionErrorMessage As String = Nothing

            APSV.LastActivityDateTime = Now

            Try

                If WebUID.HasValue Then
                    ' The user is resolved before any cache work, so an unknown user is reported
                    ' even when a cached status exists.
                    Dim dbuser As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If dbuser.Success = False Then
                        ' The lookup's extended error message becomes this item's error, and the
                        ' call ends without touching the cache.
                        item.Finalise(exceptionErrorMessage, , dbuser.ExtendedErrorMessage)
                        Return item
                    End If
                    ' The composite user name from the first row travels as exceptionErrorMessage
                    ' into every later Finalise call.
                    exceptionErrorMessage = dbuser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'remove all expired items
                For i As Integer = 1 To CacheItemList.Count
                    Dim removeitem As CacheItem = Nothing
                    ' Each entry present when the loop starts is taken once and re-added only
                    ' while its expiry is still in the future.
                    If CacheItemList.TryTake(removeitem) AndAlso removeitem.ExpiryDateTime > Now Then CacheItemList.Add(removeitem)
                Next

                'get the first matching item
                For Each cachedItem As CacheItem In (From cached As CacheItem In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' Taken together with the next line, these checks skip every cached entry
                    ' whose WebUID differs from the request, whatever its IsMaxRows value, as
                    ' judged by GeneralHelpers.ExactMatch.
                    If cachedItem.IsMaxRows AndAlso Not GeneralHelpers.ExactMatch(cachedItem.WebUID, WebUID) Then Continue For
                    If Not cachedItem.IsMaxRows AndAlso Not GeneralHelpers.ExactMatch(cachedItem.WebUID, WebUID) Then Continue For
                    ' Entries are visited in descending expiry, so the first match is the one that
                    ' lives longest. With no match, item keeps the new request and its Nothing
                    ' MasterData.
                    item = cachedItem
                    Exit For
                Next

                'no match
                If item.MasterData Is Nothing Then

                    ' This runs only on a miss. The tick count becomes the entry id checked by
                    ' CacheExists.
                    item.CacheItemID = Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig_WebStatus)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig_WebStatus)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig_WebStatus)

                    Dim conn As New Connection
                    Dim com As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStart As Long = Now.Ticks

                    ' SQLParameters creates a new WebUID parameter on each read, so the recorded
                    ' list and the command's list hold distinct objects.
                    item.Parameters = item.SQLParameters

                    Try

                        Call APSV.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        com = New SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}

                        com.Parameters.AddRange(item.SQLParameters.ToArray)

                        da.SelectCommand = com

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count

                        ' With a cap of 50 and 80 rows returned, the first 50 rows are kept and
                        ' IsMaxRows is set.
                        If item.MaxRows.HasValue AndAlso RowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                        End If

                        item.MasterData = dt
                        ' Each cached entry keeps its own WebUID, so results for different users
                        ' sit side by side in one collection.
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

                    ' A failed query returns here, skipping the row-cap handler while the outer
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
                ' The hide callback runs on every exit, including the early return after a failed
                ' user lookup.
                Call APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This returns True only when exactly one cached entry has the given tick id.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' A Nothing WebUID is a distinct cache key, matched through ExactMatch against other
        ''' entries' values.
        ''' </summary>
        Public Property WebUID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim sp As New List(Of SqlParameter)
                ' The single procedure parameter is built through ParameterHelper.CreateParameter
                ' from the current WebUID.
                sp.Add(CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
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

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Get uses this constructor so the request's WebUID is set before parameters are built or
        ''' entries compared.
        ''' </summary>
        Public Sub New(WebUID As Integer?)
            Me.WebUID = WebUID
        End Sub

    End Class

    Public Module Fields
        Public DATABASEID As String = "DATABASEID"
        Public DBUSERID As String = "DBUSERID"
        Public DEPLOYMENTDATETIME As String = "DEPLOYMENTDATETIME"
        Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
        Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
        Public ISWEBCACHEEXPIRY As String = "ISWEBCACHEEXPIRY"
        Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"
        Public LOGOUTNOTES As String = "LOGOUTNOTES"
        Public WEBUID As String = "WEBUID"
        Public ISCOMPOSITEACTIVE As String = "ISCOMPOSITEACTIVE"
    End Module

End Namespace

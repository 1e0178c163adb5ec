' Serves Asset_DispatchOrderProcessing rows for an optional asset ID, either from an in-process
' cache of earlier results or by running the usp_GetAsset_DispatchOrderProcessing stored
' procedure. Get resolves the web caller's user name, sweeps expired entries from CacheItemList
' and searches the rest newest-expiry-first. Only on a miss does it open a connection, fill a
' DataTable, cap it at the configured row limit and cache the new item. Outcomes are recorded on
' the returned CacheItem through Finalise rather than thrown to the caller.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Parameters
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.Asset_DispatchOrderProcessing
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared cache of earlier results; with its default queue, TryTake removes from the front and
    ''' Add appends at the back, which the expiry sweep relies on.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_DispatchOrderProcessing"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, which Get assigns from Date.Now.Ticks on
    ''' each fetch.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional AssetID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        Dim resultItem As New CacheItem(AssetID)
        With resultItem
            .ProcName = "usp_GetAsset_DispatchOrderProcessing"
            .RootName = "Asset_DispatchOrderProcessing"
            .RootDisplayName = "Asset_DispatchOrderProcessing"

            Dim webUsername As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' In web mode a request without a user ID is finalised and returned before the
                ' cache or database is touched.
                If APSV.IsWeb AndAlso WebUID Is Nothing Then
                    .Finalise(Nothing,,,,, True)
                    Return resultItem
                End If

                If WebUID IsNot Nothing Then
                    ' A failed user lookup ends the request with its error message; otherwise the
                    ' composite user name goes to every later Finalise call.
                    Dim DBUserCacheItem As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If DBUserCacheItem.Success = False Then
                        .Finalise(webUsername,, DBUserCacheItem.ExtendedErrorMessage)
                        Return resultItem
                    End If
                    webUsername = DBUserCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Each pass takes one item and re-adds it only if it has not expired, so expired
                ' entries drop out of the cache before the search.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Both branches require an exact AssetID match. On a hit, resultItem is replaced
                ' by the cached item, but the With block still targets the original object, so
                ' later steps name resultItem explicitly.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If Not item.AssetID.ExactMatch(AssetID) Then Continue For
                        resultItem = item
                        Exit For
                    Else
                        If item.AssetID.ExactMatch(AssetID) Then
                            resultItem = item
                            Exit For
                        End If
                    End If
                Next

                ' No MasterData means no cached match, so this procedure's timeout, cache lifetime
                ' and row cap are loaded and the query runs.
                If resultItem.MasterData Is Nothing Then

                    resultItem.CacheItemID = Date.Now.Ticks
                    resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_DispatchOrderProcessing)
                    resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_DispatchOrderProcessing)
                    resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_DispatchOrderProcessing)

                    Dim connection As New Connection  'Setup DB Connection
                    Dim command As SqlCommand    'Define DB Command
                    Dim da As New SqlDataAdapter  'Setup Adaptor <=> Connection Pipe
                    Dim dt As New DataTable       'Setup DataTable for Results

                    Dim executionStart As Long = Date.Now.Ticks
                    resultItem.Parameters = resultItem.SQLParameters()

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not connection.OpenConn(
                            _appDbCredentials.Server,
                            _appDbCredentials.Database,
                            _appDbCredentials.UserName,
                            _appDbCredentials.Password
                            ) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        command = New SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = resultItem.QueryTimeout,
                            .CommandText = resultItem.ProcName
                            }
                        command.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                        da.SelectCommand = command

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' Surplus rows are dropped and the item flagged; e.g. MaxRows 500 with 620
                        ' returned rows keeps the first 500 and sets IsMaxRows.
                        If resultItem.MaxRows < rowCount Then
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
                        End If

                        resultItem.MasterData = dt
                        CacheItemList.Add(resultItem)
                        resultItem.Finalise(webUsername, executionStart)


                    Catch ex As SqlException
                        ' SqlException is caught first so Finalise records it in a separate
                        ' argument from other exceptions.
                        resultItem.Finalise(webUsername, executionStart,,, ex)
                    Catch ex As Exception
                        resultItem.Finalise(webUsername, executionStart,, ex)
                    Finally

                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If
                        connection.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed fetch returns here, before the max-rows handler is invoked.
                    If Not resultItem.Success Then
                        Return resultItem
                    End If

                End If

                If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

                Return resultItem

            Finally
                ' Runs on every exit, early returns included, pairing with the show call made only
                ' when a query runs.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End With

    End Function

End Class
End Namespace

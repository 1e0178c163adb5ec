' Serves Asset_DispatchPalletList rows filtered by an optional dispatch layer and pallet stock
' location, reusing cached results where possible and otherwise running
' usp_GetAsset_DispatchPalletList. Get sweeps expired items, looks for a cached item that can
' answer the request, and queries and caches on a miss. On success it passes the item through
' ApplyLinq so the requested layer is filtered in memory. There is no web-user lookup, so
' webUsername stays Nothing in every Finalise call.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Parameters
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace Silos.Asset_DispatchPalletList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cache of earlier results shared by all calls on this instance; ApplyLinq returns copies, so
    ''' cached tables are not altered by later requests.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_DispatchPalletList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, taken from Date.Now.Ticks at fetch time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get](Optional DispatchLayerStockLocationID As Integer? = Nothing, Optional DispatchPalletStockLocationID As Integer? = Nothing) As CacheItem

        Dim resultItem As New CacheItem(DispatchLayerStockLocationID, DispatchPalletStockLocationID)
        With resultItem
            .ProcName = "usp_GetAsset_DispatchPalletList"
            .RootName = "Asset_DispatchPalletList"
            .RootDisplayName = "Asset_DispatchPalletList"

            Dim webUsername As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try


                Dim taken As CacheItem = Nothing
                ' Takes each item and re-adds only unexpired ones; the loop stops early if the
                ' collection empties under it.
                For i As Integer = 1 To CacheItemList.Count
                    If Not CacheItemList.TryTake(taken) Then Exit For
                    If taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated item lacks some rows, so it serves only a request with exactly
                    ' the same layer and pallet.
                    If item.IsMaxRows Then
                        If Not item.DispatchLayerStockLocationID.ExactMatch(DispatchLayerStockLocationID) OrElse Not item.DispatchPalletStockLocationID.ExactMatch(DispatchPalletStockLocationID) Then Continue For
                        resultItem = item
                        Exit For
                    Else
                        ' A complete item fetched without a layer holds every layer's rows for its
                        ' pallet, so it can serve any layer request and ApplyLinq narrows it; e.g.
                        ' a cached item with layer Nothing and pallet 12 answers a request for
                        ' layer 7 and pallet 12.
                        If item.DispatchLayerStockLocationID Is Nothing OrElse item.DispatchLayerStockLocationID.ExactMatch(DispatchLayerStockLocationID) Then
                            If item.DispatchPalletStockLocationID.ExactMatch(DispatchPalletStockLocationID) Then
                                resultItem = item
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' No match was found, so this procedure's limits are loaded and the query runs.
                If resultItem.MasterData Is Nothing Then

                    resultItem.CacheItemID = Date.Now.Ticks
                    resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_DispatchPalletList)
                    resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_DispatchPalletList)
                    resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_DispatchPalletList)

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
                        ' Rows beyond MaxRows are dropped and the item flagged, which later limits
                        ' its reuse to exact matches.
                        If resultItem.MaxRows < rowCount Then
                            resultItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
                        End If

                        resultItem.MasterData = dt
                        CacheItemList.Add(resultItem)
                        resultItem.Finalise(webUsername, executionStart)


                    Catch ex As SqlException
                        ' SqlException is caught first so Finalise records it in its own argument
                        ' slot.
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

                    ' Failed fetches return unfiltered, skipping both the max-rows handler and
                    ' ApplyLinq.
                    If Not resultItem.Success Then
                        Return resultItem
                    End If

                End If

                If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)
                ' Callers receive a filtered copy for the requested layer, never the cached item
                ' itself.
                Return resultItem.ApplyLinq(DispatchLayerStockLocationID)

            Finally
                ' Runs on every exit, including a failed fetch.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End With

    End Function

End Class
End Namespace

' Serves stock cage asset lists from an in-memory cache, falling back to the
' usp_GetAsset_StockCageList stored procedure. API.Get first purges expired cache items, then
' reuses the freshest cached item whose layer and cage location IDs cover the request. On a miss
' it queries the procedure, trims the result to MaxRows and adds the new item to the cache. No
' user lookup happens here, so webLoginName stays Nothing throughout. A successful call returns
' the result of ApplyLinq on the chosen item, narrowed by the requested layer location ID.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Asset_StockCageList

    Public Class CacheExpiry

    End Class

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' True only when exactly one cached item carries this ID.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Queue-backed, so each TryTake removes the oldest item and each Add appends.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Asset_StockCageList"

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional StockLayerStockLocationID As Integer? = Nothing, Optional StockCageStockLocationID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(StockLayerStockLocationID, StockCageStockLocationID)
            cacheItem.ProcName = "usp_GetAsset_StockCageList"
            cacheItem.RootName = "Asset_StockCageList"
            cacheItem.RootDisplayName = "Asset_StockCageList"

            Dim webLoginName As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                ' Runs on every call: the bound is read once, so each item present at the start is
                ' taken once and re-added only if it has not expired, checked against the clock at
                ' that moment.
                Dim takenItem As CacheItem = Nothing
                For takeIndex As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
                Next

                ' Items are tried newest expiry first.
                For Each item As CacheItem In (From a In CacheItemList Order By a.ExpiryDateTime Descending)
                    ' A truncated item must match both IDs exactly, since rows beyond MaxRows were
                    ' dropped.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.StockLayerStockLocationID, StockLayerStockLocationID) OrElse Not GeneralHelpers.ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then Continue For
                        cacheItem = item : Exit For
                    Else
                        ' A full item fetched with no layer ID serves any layer, but the cage ID
                        ' must always match; for example, an item cached for layer Nothing, cage
                        ' 12 serves a request for layer 3, cage 12, but not cage 13.
                        If Not item.StockLayerStockLocationID.HasValue OrElse GeneralHelpers.ExactMatch(item.StockLayerStockLocationID, StockLayerStockLocationID) Then If GeneralHelpers.ExactMatch(item.StockCageStockLocationID, StockCageStockLocationID) Then cacheItem = item : Exit For
                    End If
                Next

                If cacheItem.MasterData Is Nothing Then

                    ' Clock ticks become the ID that CacheExists looks up.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_StockCageList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_StockCageList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_StockCageList)

                    Dim oConn As New Framework.Connection

                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim queryStartTicks As Long = Date.Now.Ticks

                    ' SQLParameters is read again for the command below; SqlParameter objects
                    ' cannot belong to two parameter collections.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count

                        ' For example, 620 rows with MaxRows 500 keeps the first 500 and flags the
                        ' item as truncated.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
                        End If

                        cacheItem.MasterData = dt
                        ' Reached only after Fill succeeds, so failed queries are not cached.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheItem.Finalise(webLoginName, queryStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If oConn IsNot Nothing Then oConn.CloseConn()
                        oConn.Dispose() : da.Dispose()
                    End Try

                    ' On failure the unfiltered item is returned with its error details.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' Only the layer ID is passed, since the cage ID of any chosen item already equals
                ' the request.
                Return cacheItem.ApplyLinq(StockLayerStockLocationID)

            Finally
                ' Runs on every exit path, including early returns.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

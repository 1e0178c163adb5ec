' Serves rows from usp_GetSalesOrderLine_CheckedInWebList, filtered by delivery pallet location
' and a web user id, and caches each result in memory by those two values until it expires.
' API.Get first checks the web user: in web mode a call without WebUID is ended at once. When an
' id is given, the user is looked up through the DBUser_DALSecurity silo, and the resulting name
' is passed to every Finalise call after that. Cache pruning, matching, loading, MaxRows trimming
' and the max-rows handler then follow the same order as the checked-in list silo.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_CheckedInWebList


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_CheckedInWebList"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A Nothing WebUID means no user was given; that is rejected in web mode and accepted
        ''' otherwise.
        ''' </summary>
        Public Function [Get](Optional ByVal DeliveryPalletStockLocationName As String = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(DeliveryPalletStockLocationName, WebUID) With {
                .ProcName = "usp_GetSalesOrderLine_CheckedInWebList",
                .RootName = "SalesOrderLine_CheckedInWebList",
                .RootDisplayName = "SalesOrderLine_CheckedInWebList"
            }

            Dim webUser As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' No database call is made; Finalise gets only its last argument, and the returned
                ' item has no MasterData.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    cacheItem.Finalise(, , , , , True)
                    Return cacheItem
                End If

                If WebUID.HasValue Then

                    ' The security lookup runs before the cache is touched, so an unknown or
                    ' failing user never reaches cached data.
                    Dim result As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not result.Success Then
                        ' The lookup's ExtendedErrorMessage is passed on as this item's error, and
                        ' the method returns without loading anything.
                        cacheItem.Finalise(webUser, , result.ExtendedErrorMessage)
                        Return cacheItem
                    Else
                        ' The user name is read from the first row of the security result. When
                        ' WebUID is given, this name goes to every later Finalise; otherwise
                        ' webUser stays Nothing.
                        webUser = result.Data.Rows(0).Field(Of String)(Global.GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If

                End If

                ' The same single pass over the queue as the other list silos: each entry is taken
                ' once and put back only if it has not expired.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

                    If item.IsMaxRows Then
                        ' Both branches compare WebUID through ExactMatch. Only the location
                        ' comparison differs: ExactMatch for trimmed entries, and VB = for
                        ' untrimmed ones, where Nothing and "" count as equal.
                        If GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationName, DeliveryPalletStockLocationName) AndAlso
                                GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                            cacheItem = item
                            Exit For
                        End If

                    Else
                        If item.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName AndAlso GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If

                Next

                ' Cached entries always have MasterData, so Nothing means no entry matched this
                ' location and user.
                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInWebList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInWebList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInWebList)

                    Dim DALConn As New Framework.Connection
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim sqlCmd As SqlCommand
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters of this item's type is built from its location and WebUID; the
                    ' list recorded here is built separately from the one given to the command
                    ' below.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        ' Shown only when a database load is needed; the outer Finally hides it on
                        ' every exit.
                        APSV.ShowDALHourGlass?.Invoke

                        If Not DALConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(DALConn.ConnectionError)
                        End If

                        sqlCmd = New SqlCommand With {
                            .Connection = DALConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        da.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim totalRows As Integer = dt.Rows.Count

                        ' For example, with MaxRows 200 and 350 rows returned, IsMaxRows becomes
                        ' True and 200 rows are cached and returned.
                        If totalRows > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = dt
                        CacheItemList.Add(cacheItem)

                        ' The resolved web user name is recorded with the timing from startTicks.
                        cacheItem.Finalise(webUser, startTicks, , , , False)

                    Catch ex As SqlException
                        cacheItem.Finalise(webUser, startTicks, , , ex)
                    Catch ex As Exception
                        cacheItem.Finalise(webUser, startTicks, , ex)
                    Finally

                        ' DALConn is never Nothing here, so the connection is always closed and
                        ' disposed together with the adapter.
                        If DALConn IsNot Nothing Then
                            DALConn.CloseConn()
                        End If
                        DALConn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns its error at once and skips the max-rows handler.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If

                ' Runs for trimmed data whether it was cached or just loaded.
                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try

        End Function

    End Class


    Public Class CacheExpiry
    End Class

End Namespace

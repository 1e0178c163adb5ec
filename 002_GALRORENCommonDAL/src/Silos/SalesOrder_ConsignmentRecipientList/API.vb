' Serves a sales order's consignment recipient list from an in-memory cache and loads it from a
' stored procedure when no live entry matches. API.Get first drops expired entries. It then looks
' for the entry with the latest expiry whose SalesOrderID matches exactly. Only on a miss does it
' open a connection, fill a DataTable, cap it at the configured row limit and store the result.
' CacheItem carries the filter value and builds new SqlParameter objects from it on each access.
' Loaded results stay between calls in the BlockingCollection.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

' ReSharper disable once CheckNamespace
Namespace Silos.SalesOrder_ConsignmentRecipientList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds each successfully loaded item; entries leave it only through the expiry pass at
        ''' the start of Get.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SalesOrder_ConsignmentRecipientList"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, so an absent ID and a duplicated ID
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the matching cached item if one exists, or else a new item filled from
        ''' usp_GetSalesOrder_ConsignmentRecipientList; load errors are caught and passed to
        ''' Finalise on the returned item rather than thrown.
        ''' </summary>
        Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
            ' Starts as a fresh item and is replaced when a cached match is found, so MasterData
            ' Is Nothing below marks a cache miss.
            Dim oCacheItem As New CacheItem(SalesOrderID) With {.ProcName = "usp_GetSalesOrder_ConsignmentRecipientList", .RootName = "SalesOrder_ConsignmentRecipientList", .RootDisplayName = "SalesOrder_ConsignmentRecipientList"}
            Dim errorInProc As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' Passes once through the collection, since the bound is read once: each item is
                ' taken and re-added only if it is still unexpired. With three items of which one
                ' has expired, two remain afterwards.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now() Then CacheItemList.Add(item)
                Next

                ' Latest expiry first, so the most recently loaded matching entry is chosen.
                For Each item In From item1 In CacheItemList Order By item1.ExpiryDateTime Descending
                    ' Both branches accept only an exact SalesOrderID match, so a truncated entry
                    ' is reused in the same way as a complete one.
                    If item.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                        oCacheItem = item
                        Exit For
                    End If

                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        oCacheItem = item
                        Exit For
                    End If
                Next

                If oCacheItem.MasterData Is Nothing Then

                    ' The tick count becomes the ID that CacheExists looks up.
                    oCacheItem.CacheItemID = Date.Now.Ticks
                    oCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_ConsignmentRecipientList)
                    oCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_ConsignmentRecipientList)
                    oCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_ConsignmentRecipientList)

                    Dim oConn As New Connection
                    Dim dataAdapter As New SqlDataAdapter
                    Dim masterTable As New DataTable
                    Dim procStartTime As Long = Date.Now.Ticks

                    ' Each read of SQLParameters builds new SqlParameter objects, so this stored
                    ' list and the list added to the command are distinct; one SqlParameter cannot
                    ' belong to two command collections.
                    oCacheItem.Parameters = oCacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke
                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                              _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If

                        Dim command As New SqlCommand With {.Connection = oConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = oCacheItem.QueryTimeout, .CommandText = oCacheItem.ProcName}

                        command.Parameters.AddRange(oCacheItem.SQLParameters.ToArray())

                        dataAdapter.SelectCommand = command
                        masterTable.BeginLoadData()

                        dataAdapter.Fill(masterTable)
                        masterTable.EndLoadData()

                        Dim rowCount = masterTable.Rows.Count

                        ' MaxRows is nullable; with no value the comparison yields Nothing, which
                        ' If treats as False, so the table stays whole. With MaxRows 500 and 620
                        ' rows returned, the first 500 are kept and IsMaxRows is set.
                        If rowCount > oCacheItem.MaxRows Then
                            oCacheItem.IsMaxRows = True

                            ' If MaxRows is zero, Take yields no rows and CopyToDataTable throws
                            ' on an empty source, which the general Catch then handles.
                            masterTable = masterTable.AsEnumerable().Take(oCacheItem.MaxRows.Value).CopyToDataTable()

                        End If

                        oCacheItem.MasterData = masterTable

                        ' The item is added before Finalise and only after the fill completes, so
                        ' any exception above keeps it out of the cache.
                        CacheItemList.Add(oCacheItem)

                        oCacheItem.Finalise(errorInProc, procStartTime)
                    Catch ex As SqlException
                        oCacheItem.Finalise(errorInProc, procStartTime, sqlException:=ex)

                    Catch ex As Exception
                        oCacheItem.Finalise(errorInProc, procStartTime, exception:=ex)

                    Finally
                        ' Runs on success and on failure, releasing the connection and the
                        ' adapter.
                        oConn?.CloseConn()
                        oConn.Dispose()
                        dataAdapter.Dispose()
                    End Try

                    ' A failed load returns here and skips the max-rows handler.
                    If Not oCacheItem.Success Then Return oCacheItem
                End If

                ' Also runs for cache hits, so a truncated cached entry calls the handler each
                ' time it is served.
                If oCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(oCacheItem)

                Return oCacheItem
            Finally
                ' Hides the hourglass on every path, including cache hits where it was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function
    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property SalesOrderID As Integer?


        ''' <summary>
        ''' Rebuilt on each read from the current SalesOrderID.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID)
                }
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' A separate copy of the same parameters, again made of new objects on each read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(SalesOrderID As Integer?)
            Me.SalesOrderID = SalesOrderID
        End Sub
    End Class



End Namespace

' Serves the sales-order-line repat asset dispatch and destruction list through an in-memory cache
' keyed by composite owner client ID. Get first drops expired CacheItem entries, then reuses the
' best matching entry that remains. On a miss it runs the stored procedure, cuts the table to the
' configured row limit, caches the result and finalises it. A successful call returns the item
' made by CacheItem.ApplyLinq rather than the cached instance, and the hide-hourglass callback
' runs on every exit.
Imports System
Imports System.Linq
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_RepatAssetDispatchDestructionList
Public Class API
    ''' <summary>
    ''' Shared by every Get call on this instance, and kept between calls.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_RepatAssetDispatchDestructionList"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one cached entry has the ID. IDs come from Now.Ticks when an
    ''' entry is created, so two entries with equal ticks would make this False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ByVal CompositeOwnerClientID As Integer? = Nothing) As CacheItem

        Dim ReturnValue As New CacheItem(CompositeOwnerClientID)
        ReturnValue.ProcName = "usp_GetSalesOrderLine_RepatAssetDispatchDestructionList"
        ReturnValue.RootName = "SalesOrderLine_RepatAssetDispatchDestructionList"
        ReturnValue.RootDisplayName = "SalesOrderLine_RepatAssetDispatchDestructionList"
        Dim ee As String = Nothing
        APSV.LastActivityDateTime = Now

        Try

            ' Goes once through the Count entries present at the start. Each entry is taken out
            ' and put back only if its ExpiryDateTime is still in the future, so expired entries
            ' are dropped without rebuilding the collection.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
            Next

            For Each item As CacheItem In From ci In CacheItemList Order By ci.ExpiryDateTime Descending

                ' A truncated entry holds only its first MaxRows rows, so it is reused only for
                ' the same client ID. Narrowing it further could miss rows that were cut off.
                If item.IsMaxRows Then
                    If ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) Then
                        ReturnValue = item : Exit For
                    End If

                Else
                    ' A complete entry fetched without a client ID can serve any request, because
                    ' ApplyLinq narrows its rows afterwards.
                    If item.CompositeOwnerClientID Is Nothing OrElse ExactMatch(item.CompositeOwnerClientID, CompositeOwnerClientID) Then
                        ReturnValue = item : Exit For
                    End If
                End If

            Next

            ' MasterData is still Nothing only when no cached entry was taken, so only a cache
            ' miss reaches the database.
            If ReturnValue.MasterData Is Nothing Then

                ReturnValue.CacheItemID = Now.Ticks
                ReturnValue.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDispatchDestructionList)
                ReturnValue.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDispatchDestructionList)
                ReturnValue.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_RepatAssetDispatchDestructionList)

                Dim dbConnection As New Connection

                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim ProfileID As Long = Now.Ticks

                ReturnValue.Parameters = ReturnValue.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    cmd = New SqlCommand() With {.Connection = dbConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ReturnValue.QueryTimeout, .CommandText = ReturnValue.ProcName}
                    cmd.Parameters.AddRange(ReturnValue.SQLParameters.ToArray())

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim CachedRowCount As Integer = dt.Rows.Count

                    ' For example, with MaxRows 500 and 650 rows returned, the first 500 rows are
                    ' kept and IsMaxRows is set.
                    If CachedRowCount > ReturnValue.MaxRows Then

                        ReturnValue.IsMaxRows = True

                        dt = (From row As DataRow In dt).Take(CType(ReturnValue.MaxRows, Integer)).CopyToDataTable
                    End If

                    ReturnValue.MasterData = dt
                    CacheItemList.Add(ReturnValue)

                    ReturnValue.Finalise(ee, ProfileID)

                Catch sqEx As SqlException
                    ReturnValue.Finalise(ee, ProfileID, Nothing, Nothing, sqEx)

                Catch ex As Exception
                    ReturnValue.Finalise(ee, ProfileID, Nothing, ex, Nothing)

                Finally
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                    da.Dispose()
                End Try

                ' A failed result is returned as it is, with no filtering and no max-rows
                ' callback.
                If Not ReturnValue.Success Then Return ReturnValue
            End If

            If ReturnValue.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ReturnValue)

            Return ReturnValue.ApplyLinq(CompositeOwnerClientID)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

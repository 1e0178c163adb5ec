' Serves the stock cage list for a handling-unit stock location from a stored procedure, caching
' results keyed by a nullable location ID. API.Get drops expired entries, then looks for a cached
' entry that can answer the request. An uncapped entry fetched with no ID holds the full list and
' can serve any request. On a miss it queries, caps, caches and finalises as in the other silos,
' but with no user lookup. Every successful result is passed through CacheItem.ApplyLinq, which
' filters the cached rows in memory by the requested ID and returns a new item.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports System
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_StockCageSimpleList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_StockCageSimpleList"

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

        ''' <summary>
        ''' True only for exactly one cached entry with this id; no match and duplicates both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The caller gets the filtered copy from ApplyLinq, not the cached item itself, except
        ''' when a query fails.
        ''' </summary>
        Public Function [Get](Optional HandlingUnitStockLocationID As Integer? = Nothing) As CacheItem
            Dim uname As String = Nothing
            Dim item As New CacheItem(HandlingUnitStockLocationID)
            With item
                .ProcName = "usp_GetStockLocation_StockCageSimpleList"
                .RootName = "StockLocation_StockCageSimpleList"
                .RootDisplayName = "StockLocation_StockCageSimpleList"
            End With

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Each entry present at the start is taken once and re-added only while unexpired.
                For i As Integer = 1 To CacheItemList.Count
                    Dim el As CacheItem = Nothing
                    If CacheItemList.TryTake(el) AndAlso el.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(el)
                Next

                ' Example: with an uncapped entry cached for Nothing and a request for ID 42, that
                ' entry is reused, and ApplyLinq later keeps only the rows for 42. A capped entry
                ' may lack rows, so it serves only an exactly matching ID.
                For Each el In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                    If el.IsMaxRows Then
                        If ExactMatch(el.HandlingUnitStockLocationID, HandlingUnitStockLocationID) Then
                            item = el
                            Exit For
                        End If
                    ElseIf Not el.HandlingUnitStockLocationID.HasValue OrElse ExactMatch(el.HandlingUnitStockLocationID, HandlingUnitStockLocationID) Then
                        item = el
                        Exit For
                    End If
                Next

                ' A reused entry already holds a table, so only a miss reaches the query.
                If item.MasterData Is Nothing Then

                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSimpleList)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSimpleList)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSimpleList)

                    Dim Conn As New Connection
                    Dim Cmd As SqlCommand
                    Dim Adp As New SqlDataAdapter
                    Dim Tbl As New DataTable
                    Dim startTime As Long = DateTime.Now.Ticks

                    item.Parameters = item.SQLParameters
                    Try
                        If APSV.ShowDALHourGlass IsNot Nothing Then APSV.ShowDALHourGlass.Invoke()
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                        Cmd = New SqlCommand With {.Connection = Conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        Cmd.Parameters.AddRange(item.SQLParameters.ToArray())
                        Adp.SelectCommand = Cmd
                        Tbl.BeginLoadData()
                        Adp.Fill(Tbl)
                        Tbl.EndLoadData()

                        Dim count = Tbl.Rows.Count
                        ' If the row count is above MaxRows, the table is cut to the first MaxRows
                        ' rows and IsMaxRows is set. A Nothing MaxRows makes the test False.
                        If count > item.MaxRows Then
                            item.IsMaxRows = True
                            Tbl = (From ro In Tbl.AsEnumerable() Take item.MaxRows.Value).CopyToDataTable()
                        End If

                        item.MasterData = Tbl
                        ' The cached entry keeps the ID it was queried with, which decides which
                        ' later requests it can serve.
                        CacheItemList.Add(item)
                        item.Finalise(uname, startTime)
                    Catch ex As SqlException
                        item.Finalise(uname, startTime, , , ex)
                    Catch ex As Exception
                        item.Finalise(uname, startTime, , ex)
                    Finally
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        Adp.Dispose()
                    End Try

                    If Not item.Success Then
                        Return item
                    End If

                End If

                If item.IsMaxRows Then
                    If APSV.HandleDALIsMaxRows IsNot Nothing Then APSV.HandleDALIsMaxRows.Invoke(item)
                End If

                ' Filtering applies even to exact matches. A Nothing request keeps every row.
                Return item.ApplyLinq(HandlingUnitStockLocationID)

            Finally
                If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing means every location, both as the procedure parameter and in the in-memory
        ''' filter.
        ''' </summary>
        Public Property HandlingUnitStockLocationID() As Integer?

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("HandlingUnitStockLocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, HandlingUnitStockLocationID)
            }
            End Get
        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(HandlingUnitStockLocationID As Integer?)
            Me.HandlingUnitStockLocationID = HandlingUnitStockLocationID
        End Sub

        ''' <summary>
        ''' The constructor argument is overridden in the initializer, so the copy carries the
        ''' requested ID along with the source's cache id, expiry and max-rows flag.
        ''' </summary>
        Public Function ApplyLinq(HandlingUnitStockLocationID As Integer?) As CacheItem
            Dim newCacheItem As New CacheItem(Me.HandlingUnitStockLocationID) With {
                .HandlingUnitStockLocationID = HandlingUnitStockLocationID,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim results As IEnumerable(Of DataRow)
                Try
                    ' A row is kept when no ID was requested or its HANDLINGUNITSTOCKLOCATIONID
                    ' equals the request. For example, rows with IDs 7, 7 and 9 and a request for
                    ' 7 keep two rows. Errors such as a missing column are rethrown wrapped with
                    ' the silo name.
                    results = (From row In MasterData.AsEnumerable() Where CBool(newCacheItem.HandlingUnitStockLocationID.HasValue = False OrElse (newCacheItem.HandlingUnitStockLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.HANDLINGUNITSTOCKLOCATIONID) = newCacheItem.HandlingUnitStockLocationID)) Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for StockLocation_StockCageSimpleList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result takes the Clone
                ' branch.
                If results IsNot Nothing AndAlso results.Count > 0 Then
                    newCacheItem.MasterData = results.CopyToDataTable()
                Else
                    newCacheItem.MasterData = MasterData.Clone() 'no results but we want to keep structure so cache exist stuff good and we can handle missing result in presentation code.
                End If
            Else
                ' Copy duplicates both the structure and the rows, so the caller never shares the
                ' cached table.
                newCacheItem.MasterData = MasterData.Copy()
            End If
            Return newCacheItem
        End Function

    End Class

    Public Module Fields
        Public HANDLINGUNITSTOCKLOCATIONID As String = "HANDLINGUNITSTOCKLOCATIONID"
        Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
        Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    End Module

End Namespace

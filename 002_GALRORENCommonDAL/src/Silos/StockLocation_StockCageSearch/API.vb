' Serves stock cage search results for a stock location name from a stored procedure, keeping
' fetched results in a shared in-memory cache. API.Get first handles web callers: with no WebUID
' it returns an empty item, and otherwise it turns the WebUID into a composite user name. It then
' drops expired entries and reuses the newest matching entry. On a miss it runs the procedure,
' trims the rows to the configured cap, caches the item and finalises it. CacheItem carries the
' search name, which is both the cache key and the only SQL parameter, while Fields names the
' result columns.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports System
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_StockCageSearch
    Public Class API
        ''' <summary>
        ''' Read only on a cache miss, when the connection is opened.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "StockLocation_StockCageSearch"

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

        ''' <summary>
        ''' True only when exactly one cached entry has this id, so no match and duplicate ids both
        ''' give False. Ids are taken from Date.Now.Ticks when an entry is fetched.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' A failed query returns before the max-rows handler runs and is never added to the cache.
        ''' </summary>
        Public Function [Get](Optional StockCageStockLocationName As String = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim uname As String = Nothing
            Dim item As New CacheItem(StockCageStockLocationName)
            With item
                .ProcName = "usp_GetStockLocation_StockCageSearch"
                .RootName = "StockLocation_StockCageSearch"
                .RootDisplayName = "StockLocation_StockCageSearch"
            End With

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' In web mode, a call with no WebUID is finalised with the last flag set to True
                ' and returned, with no lookup or query.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return item
                End If

                If WebUID.HasValue Then
                    ' The user name found here is only passed to Finalise. A failed lookup returns
                    ' the lookup's own error message on the item.
                    Dim ui As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not ui.Success Then
                        item.Finalise(uname, Nothing, ui.ExtendedErrorMessage)
                        Return item
                    Else
                        uname = ui.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' The upper bound is evaluated once, so each entry present at the start is taken
                ' once and re-added only if unexpired. For example, three entries with one expired
                ' leave two.
                For i As Integer = 1 To CacheItemList.Count
                    Dim el As CacheItem = Nothing
                    If CacheItemList.TryTake(el) AndAlso el.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(el)
                Next

                ' Entries with the latest expiry are checked first, so the freshest match wins.
                ' Capped entries need ExactMatch, while uncapped ones use VB string equality,
                ' which treats Nothing and "" as equal.
                For Each el In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                    If el.IsMaxRows Then
                        If ExactMatch(el.StockCageStockLocationName, StockCageStockLocationName) Then
                            item = el
                            Exit For
                        End If
                    ElseIf el.StockCageStockLocationName = StockCageStockLocationName Then
                        item = el
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached entry matched, because a reused
                ' entry already holds its table.
                If item.MasterData Is Nothing Then

                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSearch)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSearch)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageSearch)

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
                        ' Example: with MaxRows 500 and 650 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. If MaxRows is Nothing, the comparison gives
                        ' Nothing, which If treats as False, so nothing is trimmed.
                        If count > item.MaxRows Then
                            item.IsMaxRows = True
                            Tbl = (From ro In Tbl.AsEnumerable() Take item.MaxRows.Value).CopyToDataTable()
                        End If

                        item.MasterData = Tbl
                        ' This line is reached only after a successful fill, so only complete
                        ' results enter the cache.
                        CacheItemList.Add(item)
                        item.Finalise(uname, startTime)
                    Catch ex As SqlException
                        item.Finalise(uname, startTime, , , ex)
                    Catch ex As Exception
                        item.Finalise(uname, startTime, , ex)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released either way.
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        Adp.Dispose()
                    End Try

                    If Not item.Success Then
                        Return item
                    End If

                End If

                ' This runs for both fresh and reused capped entries.
                If item.IsMaxRows Then
                    If APSV.HandleDALIsMaxRows IsNot Nothing Then APSV.HandleDALIsMaxRows.Invoke(item)
                End If

                Return item
            Finally
                ' Runs on every exit, including the early returns where the hourglass was never
                ' shown.
                If APSV.HideDALHourGlass IsNot Nothing Then APSV.HideDALHourGlass.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property StockCageStockLocationName() As String

        ''' <summary>
        ''' A new list and parameter are built on each read.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("StockCageStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, StockCageStockLocationName)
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

        Public Sub New(StockCageStockLocationName As String)
            Me.StockCageStockLocationName = StockCageStockLocationName
        End Sub

    End Class

    Public Module Fields
        Public ISINTERNAL As String = "ISINTERNAL"
        Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    End Module

End Namespace

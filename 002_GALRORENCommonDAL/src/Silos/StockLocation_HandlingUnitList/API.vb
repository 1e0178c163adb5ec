' Fetches handling-unit list rows through a stored procedure under seven optional filters,
' following the same cache-then-database flow as the label lookup. Expired entries are pruned
' first, and then the newest reusable entry is taken. A miss fills a DataTable, trims it to the
' row limit and caches it. Every successful path returns through ApplyLinq, which is given the
' request's filter values. A reused entry may have been cached under broader filters than the
' current request.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.StockLocation_HandlingUnitList
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "StockLocation_HandlingUnitList"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries this id.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Optional Booleans defaulting to Nothing are simply False, so the Boolean filters cannot
        ''' express "not specified".
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = Nothing, Optional LocationID As Integer? = Nothing, Optional ParentStockLocationID As Integer? = Nothing, Optional StockLocationName As String = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional IsInternal As Boolean = Nothing, Optional IsLastAdded As Boolean = Nothing) As CacheItem
            Dim result = New CacheItem(IsActive, LocationID, ParentStockLocationID, StockLocationName, ConsignmentClientID, IsInternal, IsLastAdded) _
            With {
                .ProcName = "usp_GetStockLocation_HandlingUnitList",
                .RootName = "StockLocation_HandlingUnitList",
                .RootDisplayName = "StockLocation_HandlingUnitList"
            }
            Dim error_text As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                'Housekeeping: make sure all old cache has been cleared down
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The count is taken once on entry; each item is taken and re-added only while
                    ' unexpired, which removes stale entries.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next
                'add retrieval of correct item from cache
                For Each match In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    ' A truncated entry lacks rows beyond the limit, so it is reused only when all
                    ' seven filters match exactly.
                    If match.IsMaxRows Then
                        If Not match.IsActive.ExactMatch(IsActive) OrElse
                            Not match.LocationID.ExactMatch(LocationID) OrElse
                            Not match.ParentStockLocationID.ExactMatch(ParentStockLocationID) OrElse
                            Not match.StockLocationName.ExactMatch(StockLocationName) OrElse
                            Not match.ConsignmentClientID.ExactMatch(ConsignmentClientID) OrElse
                            Not match.IsInternal.ExactMatch(IsInternal) OrElse
                            Not match.IsLastAdded.ExactMatch(IsLastAdded) Then
                            Continue For
                        End If
                        result = match
                        Exit For
                    End If
                    ' A complete entry is reused when each of its own filters was unset (Nothing
                    ' or False) or matches the request; IsLastAdded must always be equal. For
                    ' example, an entry cached with LocationID Nothing and IsActive False serves a
                    ' request for LocationID 7 with IsActive True.
                    If (
                        (Not match.IsActive OrElse match.IsActive = IsActive) AndAlso
                        (match.LocationID Is Nothing OrElse match.LocationID.ExactMatch(LocationID)) AndAlso
                        (match.ParentStockLocationID Is Nothing OrElse match.ParentStockLocationID.ExactMatch(ParentStockLocationID)) AndAlso
                        (match.StockLocationName Is Nothing OrElse match.StockLocationName.ExactMatch(StockLocationName)) AndAlso
                        (match.ConsignmentClientID Is Nothing OrElse match.ConsignmentClientID.ExactMatch(ConsignmentClientID)) AndAlso
                        (Not match.IsInternal OrElse match.IsInternal = IsInternal) AndAlso
                        (match.IsLastAdded = IsLastAdded)
                    ) Then
                        result = match
                        Exit For
                    End If

                Next
                ' Only a miss reaches this branch, because any reused entry already holds
                ' MasterData.
                If result.MasterData Is Nothing Then
                    'MasterData hasn't been populated, we are retrieving from DB
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitList)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitList)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_HandlingUnitList)
                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim sw = Date.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        ' If more rows come back than MaxRows allows, only the first MaxRows rows
                        ' are kept and the item is flagged as truncated.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = dt
                        ' The entry is cached only once the fill has succeeded, so exceptions
                        ' leave the list unchanged.
                        CacheItemList.Add(result)
                        result.Finalise(error_text, sw, , , , )
                    Catch ex As SqlClient.SqlException
                        result.Finalise(error_text, sw, , , ex, )
                    Catch ex As Exception
                        result.Finalise(error_text, sw, , ex, , )
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed fetch is returned without ApplyLinq or the max-rows handler.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                ' Cache hits and fresh fetches both pass through ApplyLinq with six of the
                ' request's filters; IsLastAdded is not among them, since equality on it was
                ' already required when choosing an entry.
                Return result.ApplyLinq(IsActive, LocationID, ParentStockLocationID, StockLocationName, ConsignmentClientID, IsInternal)
            Finally
                ' Runs on every return, including cache hits where ShowDALHourGlass was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
    Public Class CacheExpiry


    End Class
End Namespace

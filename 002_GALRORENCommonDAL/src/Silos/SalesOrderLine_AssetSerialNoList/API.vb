' Fetches the sales order line asset serial number list for a serial number, with a per-instance
' in-memory cache in front of the stored procedure. Get first drops expired entries, then looks
' for a live entry for the same serial number. Truncated entries must pass
' GeneralHelpers.ExactMatch, while complete ones need only plain equality. The database is queried
' only when nothing matches. New results are cut to MaxRows and stored in CacheItemList before
' being returned; a failed query is returned without being cached.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient


Namespace Silos.SalesOrderLine_AssetSerialNoList

    Public Class API

        Private ReadOnly _appDBCredentials As AppDBCredentials


        ''' <summary>
        ''' Each entry carries its own expiry and is pruned at the start of every Get.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_AssetSerialNoList"

        <System.Runtime.CompilerServices.IndexerName("CacheExists")>
        Default Public Overloads ReadOnly Property Item(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID; duplicates give False.
                Return CacheItemList.Where(Function(ci) ci.CacheItemID = id).Count = 1
            End Get
        End Property


        'Constructors
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDBCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Nothing is a usable key: VB string equality treats Nothing and "" as equal, so either
        ''' one matches a cached entry holding the other.
        ''' </summary>
        Public Function [Get](Optional ByVal AssetSerialNo As String = Nothing) As CacheItem

            ' Starts as a fresh item with no MasterData; a cache hit below replaces this
            ' reference, so MasterData still being Nothing afterwards means no match was found.
            Dim CacheItem As CacheItem = New CacheItem(AssetSerialNo) With {.ProcName = "usp_GetSalesOrderLine_AssetSerialNoList", .RootName = "SalesOrderLine_AssetSerialNoList", .RootDisplayName = "SalesOrderLine_AssetSerialNoList"}

            Dim Username As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try

                'Remove all expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Each pass takes one entry and puts it back only if it has not expired, so
                    ' Count passes examine each entry once; three entries with one expired leave
                    ' two.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'Get cached item with the highest expiry
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Truncated results are reused only on an exact match, complete ones on plain
                    ' equality. Because entries are scanned newest-expiry first, the most recently
                    ' cached match wins.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        If item.AssetSerialNo = AssetSerialNo Then
                            CacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Only a cache miss reaches the database; a hit goes straight to the max-rows
                ' check.
                If CacheItem.MasterData Is Nothing Then

                    'CacheExpiryMins
                    CacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are read per procedure. The tick-count
                    ' ID set just above is the value the CacheExists indexer looks up.
                    CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetSerialNoList)
                    CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetSerialNoList)
                    CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetSerialNoList)

                    'Connection and Command
                    Dim Connection As New Framework.Connection
                    Dim SQLCom As SqlCommand
                    'MasterData
                    Dim SDA As New SqlDataAdapter
                    Dim DT_MasterData As New DataTable

                    Dim QueryStart As Long = Date.Now.Ticks

                    'SQLParameters
                    CacheItem.Parameters = CacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not Connection.OpenConn(_appDBCredentials.Server, _appDBCredentials.Database, _appDBCredentials.UserName, _appDBCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                        SQLCom = New SqlCommand With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}

                        ' The single AssetSerialNo parameter is rebuilt from the CacheItem on each
                        ' read.
                        SQLCom.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        SDA.SelectCommand = SQLCom

                        ' BeginLoadData and EndLoadData suspend notifications and constraint
                        ' checks while Fill loads the rows.
                        DT_MasterData.BeginLoadData()

                        SDA.Fill(DT_MasterData)

                        DT_MasterData.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, the item is flagged and keeps
                        ' the first 500. When MaxRows is Nothing the comparison is not True, so
                        ' nothing is cut.
                        If DT_MasterData.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            DT_MasterData = DT_MasterData.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        CacheItem.MasterData = DT_MasterData

                        ' Reached only when every step above succeeded, so any exception leaves
                        ' the cache unchanged.
                        CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(Username, QueryStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ' SqlExceptions use a separate Finalise argument from other exceptions.
                        CacheItem.Finalise(Username, QueryStart, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        CacheItem.Finalise(Username, QueryStart, Nothing, ex, Nothing, False)

                    Finally

                        If Not Connection Is Nothing Then Connection.CloseConn()
                        Connection.Dispose()
                        SDA.Dispose()

                    End Try

                    ' Failures return at once, without the max-rows callback.
                    If Not CacheItem.Success Then Return CacheItem

                End If

                ' Fires for both fresh and cached truncated results, so the host is told each
                ' time.
                If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)

                Return CacheItem

            Finally

                ' Runs on every path, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class


End Namespace

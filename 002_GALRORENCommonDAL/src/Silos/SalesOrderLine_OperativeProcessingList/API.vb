' Fetches the operative processing list of sales order lines through a stored procedure and keeps
' the results in an in-memory cache. Get drops expired entries and looks for a cached result that
' can answer the request. If none fits, it runs the query, caps the row count, and adds the result
' to CacheItemList. In both cases it hands the result to CacheItem.ApplyLinq, which builds a
' separate filtered copy for the caller. The cache list, the credentials and the APSV settings and
' callbacks are shared by every Get call on one API instance.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_OperativeProcessingList
    Public Class API
#Region " Properties "
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; a BlockingCollection lets concurrent calls
        ''' take and add items without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "SalesOrderLine_OperativeProcessingList"

#End Region

#Region " Indexers "
        ''' <summary>
        ''' True only when exactly one cached item has this ID, so an ID that is present twice
        ''' reports False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From ci In CacheItemList Where ci.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Ctors "
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Methods "
        ''' <summary>
        ''' Each argument left as Nothing means no filter on that column. The returned item is a
        ''' filtered copy, never the cached item itself.
        ''' </summary>
        Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ProcessedByUID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional UserRoleID As Integer? = Nothing) As CacheItem

            ' Starts as a fresh, empty request item and is replaced below by a cached item when
            ' one matches; MasterData being Nothing later tells the two cases apart.
            Dim ci As New CacheItem(DateFrom:=DateFrom, DateTo:=DateTo, AssetModelID:=AssetModelID, AssetTypeID:=AssetTypeID, ConsignmentClientID:=ConsignmentClientID, ProcessedByUID:=ProcessedByUID, ServiceContractID:=ServiceContractID, UserRoleID:=UserRoleID)
            ci.ProcName = "usp_GetSalesOrderLine_OperativeProcessingList"
            ci.RootName = "SalesOrderLine_OperativeProcessingList"
            ci.RootDisplayName = "SalesOrderLine_OperativeProcessingList"

            Dim SiloErrorMessage As String = Nothing

            ' Updated on every call, even when the answer comes from the cache.
            APSV.LastActivityDateTime = Date.Now

            Try

                'delete all expired items...
                For i As Integer = 1 To CacheItemList.Count
                    Dim remove As CacheItem = Nothing
                    If CacheItemList.TryTake(remove) AndAlso remove.ExpiryDateTime > Date.Now Then CacheItemList.Add(remove)
                Next

                'get a list of non-expired items, most recently cached first...
                'so the first item to match with an equal or reduced maximum row count will be the best match...

                For Each item In (From t In CacheItemList Order By t.ExpiryDateTime Descending)
                    ' A truncated entry holds only part of the rows for its own filters, so it is
                    ' reused only when all eight values match exactly.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID) AndAlso GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) AndAlso GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then
                            ci = item
                            Exit For
                        End If
                    ElseIf GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso (item.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) AndAlso (item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso (item.ConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) AndAlso (item.ProcessedByUID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID)) AndAlso (item.ServiceContractID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso (item.UserRoleID Is Nothing OrElse GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID)) Then
                        ci = item
                        Exit For
                    End If
                Next


                If ci.MasterData Is Nothing Then

                    ' Uses the current time in ticks as a practically unique ID for the new entry.
                    ci.CacheItemID = Date.Now.Ticks

                    ' Timeout, expiry and row cap are looked up per procedure, so they can be
                    ' tuned without changing this code.
                    ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeProcessingList)
                    ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeProcessingList)
                    ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeProcessingList)

                    Dim dal As New Connection()
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable()

                    Dim startTimeTicks = Date.Now.Ticks

                    ' SQLParameters builds a new list on every read, so the command below gets a
                    ' different list from the one stored in Parameters.
                    ci.Parameters = ci.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If (Not dal.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(dal.ConnectionError)
                        End If

                        Dim sqlCmd As New SqlCommand() With {
                            .Connection = dal.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ci.QueryTimeout,
                            .CommandText = ci.ProcName
                        }

                        sqlCmd.Parameters.AddRange(ci.SQLParameters.ToArray)
                        da.SelectCommand = sqlCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim totalRows = dt.Rows.Count

                        ' With MaxRows 500 and 620 rows returned, only the first 500 are kept and
                        ' the entry is flagged. If MaxRows is Nothing the comparison is not True,
                        ' so nothing is cut.
                        If totalRows > ci.MaxRows Then
                            ci.IsMaxRows = True
                            dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable()
                        End If

                        'move dal results into the CacheItem MasterData...
                        ci.MasterData = dt
                        ' Reached only after a successful fill, so a failed query never leaves an
                        ' entry in the cache.
                        CacheItemList.Add(ci)

                        ci.Finalise(SiloErrorMessage, startTimeTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException

                        ci.Finalise(SiloErrorMessage, startTimeTicks, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        ci.Finalise(SiloErrorMessage, startTimeTicks, Nothing, ex, Nothing, False)

                    Finally

                        ' The connection is closed and then disposed on every path, including
                        ' after exceptions.
                        If dal IsNot Nothing Then
                            dal.CloseConn()
                        End If

                        dal.Dispose()

                        da.Dispose()

                    End Try

                    ' A failed item goes back without filtering, carrying whatever the Finalise
                    ' call recorded.
                    If Not ci.Success Then
                        Return ci
                    End If

                End If

                ' Runs for truncated results whether they were just fetched or taken from the
                ' cache.
                If ci.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(ci)
                End If

                ' ApplyLinq always builds a new table, so callers can change the result without
                ' altering the cached data.
                Return ci.ApplyLinq(AssetModelID:=AssetModelID, AssetTypeID:=AssetTypeID, ConsignmentClientID:=ConsignmentClientID, ProcessedByUID:=ProcessedByUID, ServiceContractID:=ServiceContractID, UserRoleID:=UserRoleID)

            Finally
                ' Runs on every exit, including cache hits and early returns, even when the
                ' hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function


#End Region

    End Class
End Namespace

' Serves rows from the stored procedure usp_GetSalesOrderLine_CheckedInList, filtered by
' current-user, recent and delivery pallet location, and keeps each result in memory per filter
' combination until it expires. API.Get first drops expired entries from the shared CacheItemList,
' then looks for an entry with the same filters, and only on a miss opens a connection, fills a
' DataTable, trims it to MaxRows and adds the new item to the list. CacheItem carries the filter
' values and turns them into the procedure's SqlParameters. Fields holds string constants, each
' equal to its own name.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Runtime.CompilerServices
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_CheckedInList


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by every call to Get on this API instance and reached by other code in the
        ''' assembly, so a thread-safe collection is used; the pruning loop in Get removes and
        ''' re-adds entries in place.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_CheckedInList"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has this id, so two entries created in the same
                ' tick would give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Optional Booleans defaulting to Nothing become False, so leaving a flag out is the same
        ''' as passing False and hits the same cache entry.
        ''' </summary>
        Public Function [Get](Optional ByVal IsCurrentUser As Boolean = Nothing, Optional ByVal IsRecent As Boolean = Nothing,
                            Optional ByVal DeliveryPalletStockLocationName As String = Nothing) As CacheItem

            ' Built up front with the requested filters; it is either replaced by a matching
            ' cached entry or filled from the database below.
            Dim cacheItem As New CacheItem(IsCurrentUser, IsRecent, DeliveryPalletStockLocationName) With {
                .ProcName = "usp_GetSalesOrderLine_CheckedInList",
                .RootName = "SalesOrderLine_CheckedInList",
                .RootDisplayName = "SalesOrderLine_CheckedInList"
            }

            Dim webUser As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' The loop count is taken once at the start, and the default backing store of
                ' BlockingCollection is a FIFO queue, so each entry is taken from the front and
                ' put back at the end once; entries whose ExpiryDateTime has passed are simply not
                ' put back.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Latest expiry first, so when several entries match, the most recently loaded one
                ' is used.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

                    ' Trimmed entries are compared through ExactMatch. Untrimmed ones use VB =,
                    ' which treats a Nothing location name and "" as equal.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.IsCurrentUser, IsCurrentUser) AndAlso GeneralHelpers.ExactMatch(item.IsRecent, IsRecent) AndAlso
                                GeneralHelpers.ExactMatch(item.DeliveryPalletStockLocationName, DeliveryPalletStockLocationName) Then
                            cacheItem = item
                            Exit For
                        End If

                    Else
                        If item.IsCurrentUser = IsCurrentUser AndAlso item.IsRecent = IsRecent AndAlso item.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName Then
                            cacheItem = item
                            Exit For
                        End If
                    End If

                Next

                ' Cached entries are added only after MasterData is set, so Nothing here means no
                ' match was found and the new item must be loaded.
                If cacheItem.MasterData Is Nothing Then

                    ' The creation tick count becomes the id that CacheExists looks up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInList)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInList)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckedInList)

                    Dim DALConn As New Framework.Connection
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim sqlCmd As SqlCommand
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so the list recorded here and
                    ' the one given to the command below are separate lists.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke

                        ' A failed open is turned into an exception, so it is reported through the
                        ' general Catch and Finalise like any other failure.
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
                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' while Fill runs, and EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim totalRows As Integer = dt.Rows.Count

                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and only the first 500 rows are kept. With MaxRows 0, Take gives no
                        ' rows, CopyToDataTable throws on an empty source, and the general Catch
                        ' handles it.
                        If totalRows > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                        End If

                        cacheItem.MasterData = dt
                        ' Added to the cache before Finalise, and only on this path, where Fill
                        ' succeeded.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(webUser, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' A SqlException is passed in a different argument slot than other
                        ' exceptions, so Finalise can tell them apart.
                        cacheItem.Finalise(webUser, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        cacheItem.Finalise(webUser, startTicks, Nothing, ex)
                    Finally

                        ' DALConn is created above and never set to Nothing, so the connection is
                        ' always closed and disposed along with the adapter.
                        If DALConn IsNot Nothing Then
                            DALConn.CloseConn()
                        End If
                        DALConn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns at once and skips the max-rows handler.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If
                End If

                ' Runs for trimmed results whether they came from the cache or were just loaded,
                ' so the handler is invoked on each such call.
                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally
                ' Runs on every exit, including cache hits and early returns, where the hourglass
                ' was never shown; the null-conditional call does nothing when no handler is set.
                APSV.HideDALHourGlass?.Invoke
            End Try

        End Function


    End Class

    Public Class CacheExpiry
    End Class

    ''' <summary>
    ''' Adds the three filter values to the framework cache item; they act as the cache key in Get
    ''' and become the procedure's arguments.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
        Public Property IsCurrentUser As Boolean
        Public Property IsRecent As Boolean
        Public Property DeliveryPalletStockLocationName As String

        Public Sub New()
            'Used in Inherited Classess
        End Sub
        Public Sub New(ByVal IsCurrentUser As Boolean, ByVal IsRecent As Boolean, ByVal DeliveryPalletStockLocationName As String)
            Me.IsCurrentUser = IsCurrentUser
            Me.IsRecent = IsRecent
            Me.DeliveryPalletStockLocationName = DeliveryPalletStockLocationName
        End Sub

        ''' <summary>
        ''' The parameter names match the stored procedure's arguments: the two flags are passed as
        ''' Bit and the location name as VarChar.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("IsCurrentUser", SqlDbType.Bit, ParameterDirection.Input, IsCurrentUser),
                    ParameterHelper.CreateParameter("IsRecent", SqlDbType.Bit, ParameterDirection.Input, IsRecent),
                    ParameterHelper.CreateParameter("DeliveryPalletStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryPalletStockLocationName)
                }
                Return parameters
            End Get

        End Property

        ''' <summary>
        ''' Returns a separate list holding the same parameters as SQLParameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class
    ''' <summary>
    ''' The web list code reads a column through another silo's Fields constant, so these strings
    ''' act as column names. They are Public fields, not constants, so other code could change them.
    ''' </summary>
    Public Module Fields
        Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
        Public SERVICETYPENAME As String = "SERVICETYPENAME"
        Public STOCKLOCATIONFULLNAME As String = "STOCKLOCATIONFULLNAME"
        Public ISCURRENTUSER As String = "ISCURRENTUSER"
        Public ISRECENT As String = "ISRECENT"
        Public DELIVERYPALLETSTOCKLOCATIONNAME As String = "DELIVERYPALLETSTOCKLOCATIONNAME"
        Public CANBEPROCESSED As String = "CANBEPROCESSED"
        Public ISALLINSTOCK As String = "ISALLINSTOCK"
        Public MODELGROUPNAME As String = "MODELGROUPNAME"
        Public COMPOSITEOWNERCLIENTNAME As String = "COMPOSITEOWNERCLIENTNAME"
    End Module

End Namespace

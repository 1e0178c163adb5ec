' Caches the results of a stored procedure that takes five optional filters, and answers later
' requests from that cache where it can. API.Get first purges expired entries from a shared
' BlockingCollection, then looks for a cached CacheItem whose data covers the request. Only when
' none does it run the procedure, cut the result to the configured row limit and add the new item
' to the cache. On success Get returns the copy made by CacheItem.ApplyLinq, which filters the
' cached table in memory on four of the filters, so callers get a separate table rather than the
' cached one.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports System.Linq
Namespace Silos.DispatchOrderStockLocation_StockCageFullList
''' <summary>
''' One cached procedure result, with the filter values it was fetched with. A Nothing filter means
''' the data was not narrowed on that column, which lets API.Get reuse the item for narrower
''' requests.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem
    Public Property HandlingUnitStockLocationName As String
    ''' <summary>
    ''' LocationID is the one filter that ApplyLinq never applies in memory, so API.Get reuses an
    ''' item only when LocationID matches exactly.
    ''' </summary>
    Public Property LocationID As Integer?
    Public Property StockCageStockLocationName As String
    Public Property DispatchOrderPriorityID As Integer?
    Public Property StockLocationStockLocationID As Integer?
    ''' <summary>
    ''' Builds new SqlParameter objects on every read. API.Get reads it once for item.Parameters and
    ''' again for the command, so the two lists never share a parameter object, because a
    ''' SqlParameter may belong to only one SqlParameterCollection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter)({
                 GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, HandlingUnitStockLocationName),
                  GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                  GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockCageStockLocationName),
                  GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderPriorityID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderPriorityID),
                  GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationStockLocationID)
                                })
        End Get
    End Property
    ''' <summary>
    ''' Copies SQLParameters into a fresh list, so it always holds the five parameters built there.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ByVal HandlingUnitStockLocationName As String, ByVal LocationID As Integer?, ByVal StockCageStockLocationName As String, ByVal DispatchOrderPriorityID As Integer?, ByVal StockLocationStockLocationID As Integer?)
        Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
        Me.LocationID = LocationID
        Me.StockCageStockLocationName = StockCageStockLocationName
        Me.DispatchOrderPriorityID = DispatchOrderPriorityID
        Me.StockLocationStockLocationID = StockLocationStockLocationID
    End Sub
    ''' <summary>
    ''' Returns a new item that keeps this item's LocationID and cache metadata but takes the four
    ''' given filters, with MasterData narrowed to the matching rows. For example, a cached item
    ''' fetched with only LocationID 5 and a request for StockCageStockLocationName "cage1" yields a
    ''' table holding only rows whose column upper-cases to "CAGE1".
    ''' </summary>
    Public Function ApplyLinq(ByVal HandlingUnitStockLocationName As String, ByVal StockCageStockLocationName As String, ByVal DispatchOrderPriorityID As Integer?, ByVal StockLocationStockLocationID As Integer?) As CacheItem

        ' The constructor arguments are overwritten by the initializer for four filters, so only
        ' LocationID survives from this item. CacheItemID, expiry and IsMaxRows are carried over
        ' so the copy reports the same cache entry.
        Dim newItem As New CacheItem(Me.HandlingUnitStockLocationName, Me.LocationID, Me.StockCageStockLocationName, Me.DispatchOrderPriorityID, Me.StockLocationStockLocationID) With {.HandlingUnitStockLocationName = HandlingUnitStockLocationName, .StockCageStockLocationName = StockCageStockLocationName, .DispatchOrderPriorityID = DispatchOrderPriorityID, .StockLocationStockLocationID = StockLocationStockLocationID, .CacheItemID = Me.CacheItemID, .CacheExpiryMins = Me.CacheExpiryMins, .ExpiryDateTime = Me.ExpiryDateTime, .ProcName = Me.ProcName, .RootName = Me.RootName, .RootDisplayName = Me.RootDisplayName, .IsMaxRows = Me.IsMaxRows}
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)
            Try
                ' A filter left as Nothing accepts every row. Names are compared
                ' case-insensitively, and a null column counts as an empty string so ToUpper is
                ' never called on Nothing.
                rows = (From row As DataRow In MasterData.AsEnumerable
                        Where
                   (newItem.HandlingUnitStockLocationName Is Nothing OrElse (newItem.HandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = newItem.HandlingUnitStockLocationName.ToUpper)) _
                   AndAlso
                   (newItem.StockCageStockLocationName Is Nothing OrElse (newItem.StockCageStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKCAGESTOCKLOCATIONNAME), "").ToUpper = newItem.StockCageStockLocationName.ToUpper)) _
                   AndAlso
                   (newItem.DispatchOrderPriorityID Is Nothing OrElse (newItem.DispatchOrderPriorityID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHORDERPRIORITYID) = newItem.DispatchOrderPriorityID)) _
                   AndAlso
                   (newItem.StockLocationStockLocationID Is Nothing OrElse (newItem.StockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKLOCATIONSTOCKLOCATIONID) = newItem.StockLocationStockLocationID)) _
                      Select row).ToList()
            Catch ex As Exception
                ' Wraps any failure in the query with the root name, keeping the original
                ' exception as the inner one.
                Throw New Exception("Linq filtering exception for DispatchOrderStockLocation_StockCageFullList", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies
            ' an empty table with the same schema instead.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                newItem.MasterData = rows.CopyToDataTable
            Else
                'no rows cached for the filtered item
                newItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates schema and rows, so the returned item never shares the cached table.
            newItem.MasterData = MasterData.Copy
        End If
        Return newItem
    End Function
End Class
Public Class API
    ''' <summary>
    ''' Server, database and login used to open a connection each time Get has to query the
    ''' database.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Cache shared by every Get call on this instance. Items are added after a successful fill and
    ''' removed only by the expiry purge.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DispatchOrderStockLocation_StockCageFullList"
    ''' <summary>
    ''' True only when exactly one cached item carries the given ID. No match or duplicates give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim itemCount As Integer = (From item In CacheItemList Where item.CacheItemID = id).Count
            If itemCount = 1 Then
                Return True
            End If
            Return False
        End Get
    End Property
    Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Entry point for callers. It serves from cache or the database, then returns the filtered
    ''' copy from ApplyLinq, or the unfiltered item when the database call did not succeed.
    ''' </summary>
    Public Function [Get](Optional HandlingUnitStockLocationName As String = Nothing, Optional LocationID As Integer? = Nothing, Optional StockCageStockLocationName As String = Nothing, Optional DispatchOrderPriorityID As Integer? = Nothing, Optional StockLocationStockLocationID As Integer? = Nothing) As CacheItem
        ' Starts as the request item. It is replaced by a cached item if one covers the request,
        ' and otherwise becomes the new cache entry.
        Dim item As New CacheItem(HandlingUnitStockLocationName, LocationID, StockCageStockLocationName, DispatchOrderPriorityID, StockLocationStockLocationID) With {.ProcName = "usp_GetDispatchOrderStockLocation_StockCageFullList", .RootName = "DispatchOrderStockLocation_StockCageFullList", .RootDisplayName = "DispatchOrderStockLocation_StockCageFullList"}
        Dim connectionName As String = Nothing
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            'Remove expired Cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim expiredItem As CacheItem = Nothing
                If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
            Next
            ' Newest expiry is tried first, so the freshest covering item wins when several
            ' qualify.
            For Each itm As CacheItem In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                ' A truncated item may be missing rows that a narrower request needs, so it is
                ' reused only when all five filters match the request.
                If itm.IsMaxRows Then
                    If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.HandlingUnitStockLocationName, HandlingUnitStockLocationName) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.LocationID, LocationID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.StockCageStockLocationName, StockCageStockLocationName) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.DispatchOrderPriorityID, DispatchOrderPriorityID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.StockLocationStockLocationID, StockLocationStockLocationID) Then
                        item = itm
                        Exit For
                    End If
                Else
                    ' A complete item covers the request if LocationID matches and each other
                    ' filter either matches or was Nothing when fetched. For example, an item
                    ' fetched with LocationID 5 alone serves LocationID 5 with
                    ' DispatchOrderPriorityID 2, and ApplyLinq then narrows it.
                    If (itm.HandlingUnitStockLocationName Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.HandlingUnitStockLocationName, HandlingUnitStockLocationName)) _
                        AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.LocationID, LocationID) _
                        AndAlso (itm.StockCageStockLocationName Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.StockCageStockLocationName, StockCageStockLocationName)) _
                        AndAlso (itm.DispatchOrderPriorityID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.DispatchOrderPriorityID, DispatchOrderPriorityID)) _
                        AndAlso (itm.StockLocationStockLocationID Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(itm.StockLocationStockLocationID, StockLocationStockLocationID)) Then
                        item = itm
                        Exit For
                    End If
                End If
            Next

            ' Still no data means no cached item covered the request, so the procedure must run
            ' with all five request values.
            If item.MasterData Is Nothing Then
                ' Tick count of the current time serves as a unique ID that CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageFullList)
                item.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageFullList)
                item.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchOrderStockLocation_StockCageFullList)
                'Connect to db
                Dim conn As New GALROREN.Common.DAL.Framework.Connection, da As New SqlDataAdapter, dt As New System.Data.DataTable
                Dim startTimeTicks As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try
                    GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as an exception, so it reaches the general catch and
                    ' is recorded through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        Dim command As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        da.SelectCommand = command
                        ' Suspending notifications and constraints while loading speeds the fill,
                        ' and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        'If query has returned more than the maximum number of rows, set the current item so that the data layer knows MaxRows has been returned
                        Dim rowCount As Integer = dt.Rows.Count
                        ' For example, with MaxRows 1000 and 1500 rows returned, only the first
                        ' 1000 are kept and the item is flagged. A Nothing MaxRows makes the
                        ' comparison Nothing, so no truncation happens.
                        If rowCount > item.MaxRows Then
                            item.IsMaxRows = True
                            dt = (From row In dt.AsEnumerable Take item.MaxRows.Value).CopyToDataTable
                        End If
                        item.MasterData = dt
                        ' The item is cached before Finalise runs. Only data that filled without
                        ' an exception is ever added.
                        CacheItemList.Add(item)
                        item.Finalise(connectionName, startTimeTicks)
                    End If
                Catch ex As SqlException
                    item.Finalise(connectionName, startTimeTicks, sqlException:=ex)
                Catch ex As Exception
                    item.Finalise(connectionName, startTimeTicks, exception:=ex)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed item is returned as is, without in-memory filtering.
                If item.Success = False Then
                    Return item
                End If
            End If

            ' Raised for truncated items whether freshly fetched or found in the cache, so the
            ' caller is told each time it receives partial data.
            If item.IsMaxRows Then
                GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item.ApplyLinq(HandlingUnitStockLocationName, StockCageStockLocationName, DispatchOrderPriorityID, StockLocationStockLocationID)

        Finally
            ' Runs on every exit, including early returns and exceptions. The show call only
            ' happens when the database is queried.
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
Public Class CacheExpiry
End Class
''' <summary>
''' Column names of the procedure's result table. ApplyLinq reads four of them: the two stock
''' location names, the priority ID and the stock location ID.
''' </summary>
Public Module Fields
    Public AVAILABLETOPROCESSDATE As String = "AVAILABLETOPROCESSDATE"
    Public HANDLINGUNITSTOCKLOCATIONNAME As String = "HANDLINGUNITSTOCKLOCATIONNAME"
    Public LOCATIONID As String = "LOCATIONID"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public PRIORITYNAME As String = "PRIORITYNAME"
    Public STOCKCAGESTOCKLOCATIONID As String = "STOCKCAGESTOCKLOCATIONID"
    Public STOCKCAGESTOCKLOCATIONNAME As String = "STOCKCAGESTOCKLOCATIONNAME"
    Public STOCKLOCATIONSTOCKLOCATIONNAME As String = "STOCKLOCATIONSTOCKLOCATIONNAME"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
    Public DISPATCHORDERPRIORITYID As String = "DISPATCHORDERPRIORITYID"
    Public DISPATCHORDERCOUNT As String = "DISPATCHORDERCOUNT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ALLDISPATCHORDERASSETCOUNT As String = "ALLDISPATCHORDERASSETCOUNT"
    Public STOCKLOCATIONSTOCKLOCATIONID As String = "STOCKLOCATIONSTOCKLOCATIONID"
End Module
End Namespace

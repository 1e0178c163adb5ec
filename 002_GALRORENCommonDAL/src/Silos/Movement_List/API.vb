' Serves movement-list queries through an in-memory cache of stored-procedure results. Get first
' drops expired entries, then looks for a cached result it can reuse: a truncated result only for
' identical filters, a complete one also for narrower requests. On a miss it runs
' usp_GetMovement_List with the request's parameters, caps the rows at the configured maximum and
' stores the new CacheItem. Either way the item returned comes from ApplyLinq, which filters the
' cached rows in memory, and the busy indicator is hidden on every exit.
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports System.Linq
Namespace Silos.Movement_List
Public Class API


    ''' <summary>
    ''' Server, database and login used to open the connection for every fresh fetch; set once by
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Results shared by all calls on this instance; BlockingCollection lets concurrent callers add
    ''' and take entries without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Movement_List"

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has this id, so zero or duplicate matches give
    ''' False; ids come from DateTime.Now.Ticks when an entry is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

''' <summary>
''' An optional argument left as Nothing means no filter on that column. Returns the item produced
''' by ApplyLinq, or, when a fetch fails, the unsuccessful CacheItem itself.
''' </summary>
Function [Get](Optional ByVal AddedFromDate As DateTime? = Nothing, _
 Optional ByVal AddedToDate As DateTime? = Nothing, _
 Optional ByVal AssetModelID As Integer? = Nothing, _
 Optional ByVal AssetSerialNo As String = Nothing, _
 Optional ByVal AssetTypeID As Integer? = Nothing, _
 Optional ByVal ConsignmentClientID As Integer? = Nothing, _
 Optional ByVal ManufacturerID As Integer? = Nothing, _
 Optional ByVal MovementTypeID As Integer? = Nothing, _
 Optional ByVal FromLocationID As Integer? = Nothing, _
 Optional ByVal ChargeableDispatchOrderID As Integer? = Nothing, _
 Optional ByVal DispatchOrderID As Integer? = Nothing, _
 Optional ByVal AddedByUID As Integer? = Nothing, _
  Optional ByVal FilterFromStockLocationName As String = Nothing, _
  Optional ByVal FilterToStockLocationName As String = Nothing, _
 Optional ByVal CompositeOwnerClientID As Integer? = Nothing, _
 Optional ByVal ReturnReasonID As Integer? = Nothing, _
 Optional ByVal ModelGroupID As Integer? = Nothing, _
 Optional ByVal WorkflowTypeID As Integer? = Nothing, _
 Optional ByVal ServiceContractID As Integer? = Nothing _
) As CacheItem
    ' Built up front from the request; on a hit it is replaced by the cached entry, on a miss it
    ' is filled from the database and cached.
    Dim CItem As New CacheItem(AddedFromDate, AddedToDate, AssetModelID, AssetSerialNo, AssetTypeID, ConsignmentClientID, ManufacturerID, MovementTypeID, FromLocationID, ChargeableDispatchOrderID, DispatchOrderID, AddedByUID, FilterFromStockLocationName, FilterToStockLocationName, CompositeOwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)
    ' ProcName is the stored procedure run on a cache miss.
    CItem.ProcName = "usp_GetMovement_List"
    CItem.RootName = "Movement_List"
    CItem.RootDisplayName = "Movement_List"
    Dim CacheError As String = Nothing
    ' Stamped on every call, whether or not the cache answers it.
    APSV.LastActivityDateTime = DateTime.Now

    Try
        'Remove any Expired Items
        For i As Integer = 1 To CacheItemList.Count
            ' Each entry is taken once and put back only if its expiry is still in the future. The
            ' default backing store is a FIFO queue, so re-added entries go to the back, and
            ' looping over the starting Count visits each entry once.
            Dim expiredItem As CacheItem = Nothing
            If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next
        'Is there any usable data already within Cache
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
            ' Entries with the latest expiry are tried first, so the freshest usable one wins. A
            ' truncated entry lacks the rows beyond MaxRows, so it can only answer a request whose
            ' every filter matches exactly, dates included.
            If cachedItem.IsMaxRows Then
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedFromDate, AddedFromDate) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedToDate, AddedToDate) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.MovementTypeID, MovementTypeID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FromLocationID, FromLocationID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ChargeableDispatchOrderID, ChargeableDispatchOrderID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedByUID, AddedByUID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterFromStockLocationName, FilterFromStockLocationName) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FilterToStockLocationName, FilterToStockLocationName) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CompositeOwnerClientID, CompositeOwnerClientID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ReturnReasonID, ReturnReasonID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ModelGroupID, ModelGroupID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.WorkflowTypeID, WorkflowTypeID) Then
                    Continue For
                End If
                If Not Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceContractID, ServiceContractID) Then
                    Continue For
                End If
                ' Every filter matches, so the truncated entry is reused as it is.
                CItem = cachedItem
                Exit For
            End If
            ' A complete entry can also serve a narrower request: a filter the entry was fetched
            ' without accepts any requested value, because ApplyLinq narrows the rows afterwards.
            ' Dates, FromLocationID and both stock-location names must match exactly, since
            ' ApplyLinq never receives them. Example: an entry fetched with MovementTypeID 3 and
            ' no AssetModelID serves a request for MovementTypeID 3 and AssetModelID 7, but not
            ' one for MovementTypeID 4.
            If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedFromDate, AddedFromDate) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedToDate, AddedToDate) Then
                If Not cachedItem.AssetModelID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
                    If cachedItem.AssetSerialNo Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then
                        If Not cachedItem.AssetTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                            If Not cachedItem.ConsignmentClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
                                If Not cachedItem.ManufacturerID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
                                    If Not cachedItem.MovementTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.MovementTypeID, MovementTypeID) Then
                                        If Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.FromLocationID, FromLocationID) Then
                                            If Not cachedItem.ChargeableDispatchOrderID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ChargeableDispatchOrderID, ChargeableDispatchOrderID) Then
                                                If Not cachedItem.DispatchOrderID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.DispatchOrderID, DispatchOrderID) Then
                                                    If Not cachedItem.AddedByUID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AddedByUID, AddedByUID) Then
                                                        ' Compared with the = operator, under which Nothing
                                                        ' and an empty string count as equal.
                                                        If cachedItem.FilterFromStockLocationName = FilterFromStockLocationName AndAlso cachedItem.FilterToStockLocationName = FilterToStockLocationName Then
                                                            If Not cachedItem.CompositeOwnerClientID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CompositeOwnerClientID, CompositeOwnerClientID) Then
                                                                If Not cachedItem.ReturnReasonID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ReturnReasonID, ReturnReasonID) Then
                                                                    If Not cachedItem.ModelGroupID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ModelGroupID, ModelGroupID) Then
                                                                        If Not cachedItem.WorkflowTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.WorkflowTypeID, WorkflowTypeID) Then
                                                                            If Not cachedItem.ServiceContractID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceContractID, ServiceContractID) Then
                                                                                CItem = cachedItem
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Still empty only when no cached entry was chosen, because an entry enters the cache only
        ' after its MasterData is set.
        If CItem.MasterData Is Nothing Then
            'Get the Data from the database
            CItem.CacheItemID = DateTime.Now.Ticks
            CItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_List)
            CItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_List)
            CItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_List)
            Dim DBConn As New Connection
            Dim cmd As SqlCommand
            Dim adp As New SqlDataAdapter
            Dim DT As New DataTable
            Dim longid = DateTime.Now.Ticks
            CItem.Parameters = CItem.SQLParameters
            Try
                ' Shown only on the fetch path; the outer Finally hides it on every exit.
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                'Open DB Connection
                If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)
                ' Reached only once the connection is open; a failed open is thrown above with the
                ' connection's error text, so the handlers below pass it to Finalise.
                cmd = New SqlCommand With {.Connection = DBConn.Conn, _
                                .CommandType = CommandType.StoredProcedure, _
                                .CommandTimeout = CItem.QueryTimeout, _
                                .CommandText = CItem.ProcName}
                cmd.Parameters.AddRange(CItem.SQLParameters.ToArray)
                adp.SelectCommand = cmd
                ' BeginLoadData suspends notifications and constraint checks while Fill loads the
                ' rows, and EndLoadData restores them.
                DT.BeginLoadData()
                adp.Fill(DT)
                DT.EndLoadData()
                'Lookup Paging Improvement
                Dim rows = DT.Rows.Count
                ' When MaxRows is Nothing the comparison yields Nothing, which If treats as False,
                ' so no cap applies. Example: with MaxRows 500 and 620 rows returned, the first
                ' 500 are kept and the entry is marked truncated, which limits later reuse to
                ' exact matches.
                If rows > CItem.MaxRows Then
                    CItem.IsMaxRows = True
                    DT = DT.AsEnumerable.Take(CItem.MaxRows.Value).CopyToDataTable
                End If
                CItem.MasterData = DT
                ' Added before Finalise and only after a successful fill, so a failed fetch never
                ' enters the cache.
                CacheItemList.Add(CItem)
                CItem.Finalise(CacheError, longid, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SQL errors and other errors go to different Finalise arguments; Success is
                ' checked after the Try.
                CItem.Finalise(CacheError, longid, Nothing, Nothing, ex, False)
            Catch ex As Exception
                CItem.Finalise(CacheError, longid, Nothing, ex, Nothing, False)
            Finally
                ' Runs whether or not the fetch succeeded, closing the connection and disposing it
                ' and the adapter.
                If Not DBConn Is Nothing Then
                    DBConn.CloseConn()
                End If
                DBConn.Dispose()
                adp.Dispose()
            End Try
            ' A failed fetch returns the item as it is, without in-memory filtering.
            If Not CItem.Success Then
                Return CItem
            End If
        End If
        ' Raised for fresh and cached truncated results alike, so a handler learns that rows were
        ' capped.
        If CItem.IsMaxRows Then
            Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(CItem)
        End If
        'Return the Data Requested from CacheItem
        Return CItem.ApplyLinq( _
                        AssetModelID, _
                        AssetSerialNo, _
                        AssetTypeID, _
                        ConsignmentClientID, _
                        ManufacturerID, _
                        MovementTypeID, _
                        ChargeableDispatchOrderID, DispatchOrderID, AddedByUID, _
                        CompositeOwnerClientID, _
                        ReturnReasonID, _
                        ModelGroupID, _
                        WorkflowTypeID, _
                        ServiceContractID _
                        )
    Finally
        ' Runs on every exit, including cache hits and the early return after a failed fetch.
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

End Function
End Class
End Namespace

' Answers movement report list requests from an in-memory cache of stored procedure result sets,
' and goes to SQL Server only when no cached set can serve the filters. Get builds a CacheItem
' from its arguments and drops expired entries from the shared CacheItemList. It then looks for a
' reusable entry, fetching and caching a new set if none fits. It ends by returning the set
' narrowed through ApplyLinq. The cache lives on the API instance, so every Get on that instance
' reads and changes the same collection.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Enums.DRGWEBEnums
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Exceptions
Imports System.Collections.Concurrent

Namespace Silos.Movement_ReportList

    Partial Public Class CacheExpiry
    End Class

    Partial Public Class API

        ''' <summary>
        ''' Set once by the constructor and used for the connection opened on each cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' A BlockingCollection backed by its default FIFO queue, so taking from the front and
        ''' adding at the back visits items in turn and allows concurrent TryTake and Add.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)()
        Friend Property CacheName As String = "Movement_ReportList"

#Region "Fields"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Returns False both when no entry has the ID and when two entries share it, which
                ' can happen because IDs come from clock ticks.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Only stores the credentials; no connection is opened until a Get misses the cache.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every filter is optional, and Nothing means no restriction on that field. A failed fetch
        ''' returns the unfiltered item straight away; otherwise the result is the item after
        ''' ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional ByVal AddedFromDate As Date? = Nothing,
                               Optional ByVal AddedToDate As Date? = Nothing,
                             Optional ByVal AddedByUID As Integer? = Nothing,
                               Optional ByVal AssetModelID As Integer? = Nothing,
                               Optional ByVal AssetSerialNo As String = Nothing,
                             Optional ByVal AssetTypeID As Integer? = Nothing,
                             Optional ByVal ChargeableDispatchOrderID As Integer? = Nothing,
                             Optional ByVal ConsignmentClientID As Integer? = Nothing,
                             Optional ByVal DispatchOrderID As Integer? = Nothing,
                             Optional ByVal FilterFromStockLocationName As String = Nothing,
                             Optional ByVal FilterToStockLocationName As String = Nothing,
                             Optional ByVal FromLocationID As Integer? = Nothing,
                               Optional ByVal ManufacturerID As Integer? = Nothing,
                               Optional ByVal MovementTypeID As Integer? = Nothing,
                               Optional ByVal OwnerClientID As Integer? = Nothing,
                             Optional ByVal ReturnReasonID As Integer? = Nothing,
                             Optional ByVal ModelGroupID As Integer? = Nothing,
                             Optional ByVal WorkflowTypeID As Integer? = Nothing,
                           Optional ByVal ServiceContractID As Integer? = Nothing) As CacheItem
            ' The new item carries the requested criteria and becomes a cache entry only if no
            ' cached set is chosen below.
            Dim item = New CacheItem(AddedFromDate, AddedToDate, AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, ChargeableDispatchOrderID, ConsignmentClientID, DispatchOrderID, FilterFromStockLocationName, FilterToStockLocationName, FromLocationID, ManufacturerID, MovementTypeID, OwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)

            item.ProcName = "usp_GetMovement_ReportList"
            item.RootName = "Movement_ReportList"
            item.RootDisplayName = "Movement_ReportList"
            Dim handlingMessage As String = Nothing

            ' Records activity time on every call, whether or not the cache answers it.
            APSV.LastActivityDateTime = DateTime.Now


            ' The outer Finally hides the hourglass on every exit, including the early return
            ' after a failed fetch.
            Try
                '// remove expired items
                For i As Integer = 1 To CacheItemList.Count
                    ' Runs once per item counted at the start, taking each from the front and
                    ' re-adding it only if still live. For example, with three items and one past
                    ' expiry, two remain. A failed TryTake adds nothing.
                    Dim expired As CacheItem = Nothing
                    ' Strictly greater than Now, so an item expiring at this exact moment is
                    ' dropped.
                    If CacheItemList.TryTake(expired) AndAlso expired.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expired)
                Next

                '// check item and more recent items to see if they have an exact state match but can service the filter request
                For Each [set] In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' Candidates are tried latest expiry first. A truncated set lacks rows beyond
                    ' MaxRows, so it may only serve a request whose 19 criteria all match exactly.
                    If [set].IsMaxRows Then
                        If Not [set].AddedFromDate.ExactMatch(AddedFromDate) OrElse Not [set].AddedToDate.ExactMatch(AddedToDate) OrElse Not [set].AddedByUID.ExactMatch(AddedByUID) OrElse Not [set].AssetModelID.ExactMatch(AssetModelID) OrElse Not [set].AssetSerialNo.ExactMatch(AssetSerialNo) OrElse Not [set].AssetTypeID.ExactMatch(AssetTypeID) OrElse Not [set].ChargeableDispatchOrderID.ExactMatch(ChargeableDispatchOrderID) OrElse Not [set].ConsignmentClientID.ExactMatch(ConsignmentClientID) OrElse Not [set].DispatchOrderID.ExactMatch(DispatchOrderID) OrElse Not [set].FilterFromStockLocationName.ExactMatch(FilterFromStockLocationName) OrElse Not [set].FilterToStockLocationName.ExactMatch(FilterToStockLocationName) OrElse Not [set].FromLocationID.ExactMatch(FromLocationID) OrElse Not [set].ManufacturerID.ExactMatch(ManufacturerID) OrElse Not [set].MovementTypeID.ExactMatch(MovementTypeID) OrElse Not [set].OwnerClientID.ExactMatch(OwnerClientID) OrElse Not [set].ReturnReasonID.ExactMatch(ReturnReasonID) OrElse Not [set].ModelGroupID.ExactMatch(ModelGroupID) OrElse Not [set].WorkflowTypeID.ExactMatch(WorkflowTypeID) OrElse Not [set].ServiceContractID.ExactMatch(ServiceContractID) Then Continue For
                        item = [set]
                        Exit For
                    Else
                        ' A complete set can serve a narrower request. Dates, FromLocationID and
                        ' both location names must match, while each other field passes if the
                        ' cached set had no value for it. For example, a set cached without
                        ' ManufacturerID serves a request for ManufacturerID 5, but a set cached
                        ' with 5 cannot serve 7. VB's = treats Nothing and an empty string as
                        ' equal.
                        If [set].AddedFromDate.ExactMatch(AddedFromDate) AndAlso [set].AddedToDate.ExactMatch(AddedToDate) AndAlso (Not [set].AddedByUID.HasValue OrElse [set].AddedByUID.ExactMatch(AddedByUID)) AndAlso (Not [set].AssetModelID.HasValue OrElse [set].AssetModelID.ExactMatch(AssetModelID)) AndAlso ([set].AssetSerialNo Is Nothing OrElse [set].AssetSerialNo.ExactMatch(AssetSerialNo)) AndAlso (Not [set].AssetTypeID.HasValue OrElse [set].AssetTypeID.ExactMatch(AssetTypeID)) AndAlso (Not [set].ChargeableDispatchOrderID.HasValue OrElse [set].ChargeableDispatchOrderID.ExactMatch(ChargeableDispatchOrderID)) AndAlso (Not [set].ConsignmentClientID.HasValue OrElse [set].ConsignmentClientID.ExactMatch(ConsignmentClientID)) AndAlso (Not [set].DispatchOrderID.HasValue OrElse [set].DispatchOrderID.ExactMatch(DispatchOrderID)) AndAlso [set].FilterFromStockLocationName = FilterFromStockLocationName AndAlso [set].FilterToStockLocationName = FilterToStockLocationName AndAlso [set].FromLocationID.ExactMatch(FromLocationID) AndAlso (Not [set].ManufacturerID.HasValue OrElse [set].ManufacturerID.ExactMatch(ManufacturerID)) AndAlso (Not [set].MovementTypeID.HasValue OrElse [set].MovementTypeID.ExactMatch(MovementTypeID)) AndAlso (Not [set].OwnerClientID.HasValue OrElse [set].OwnerClientID.ExactMatch(OwnerClientID)) AndAlso (Not [set].ReturnReasonID.HasValue OrElse [set].ReturnReasonID.ExactMatch(ReturnReasonID)) AndAlso (Not [set].ModelGroupID.HasValue OrElse [set].ModelGroupID.ExactMatch(ModelGroupID)) AndAlso (Not [set].WorkflowTypeID.HasValue OrElse [set].WorkflowTypeID.ExactMatch(WorkflowTypeID)) AndAlso (Not [set].ServiceContractID.HasValue OrElse [set].ServiceContractID.ExactMatch(ServiceContractID)) Then
                            ' Using the cached item leaves MasterData set, so the fetch below is
                            ' skipped.
                            item = [set]
                            Exit For
                        End If
                    End If
                Next

                '// data not available in the cache (or cache item has expired) so retrieve data from source
                If item.MasterData Is Nothing Then

                    ' The ID comes from clock ticks, so two items made in the same tick get the
                    ' same ID.
                    item.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are looked up per procedure from the data
                    ' layer settings.
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_ReportList)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_ReportList)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_ReportList)
                    Dim cn = New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable

                    ' Identifies this query run to Finalise on both the success and failure paths.
                    Dim SQLQueryID = Date.Now.Ticks

                    '// populate in scope parameters
                    item.Parameters = item.SQLParameters
                    Try

                        '// open and setup database connection
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception carrying the connection error,
                        ' which the general Catch passes to Finalise.
                        If cn.OpenConn(_appDbCredentials.Server,
                                       _appDbCredentials.Database,
                                       _appDbCredentials.UserName,
                                       _appDbCredentials.Password) = False Then Throw New Exception(cn.ConnectionError)
                        cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        da.SelectCommand = cmd

                        '// retrieve data
                        dt.BeginLoadData()
                        ' BeginLoadData and EndLoadData around Fill suspend notifications, index
                        ' upkeep and constraints while rows load.
                        da.Fill(dt)
                        dt.EndLoadData()

                        '// Check for Max Rows exceeded
                        If dt.Rows.Count > item.MaxRows Then
                            ' For example, with MaxRows 500 and 730 rows returned, only the first
                            ' 500 are kept and the set is marked truncated.
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        '// store retrieved data in cache collection
                        item.MasterData = dt
                        ' The item is cached only after a successful fill, so an exception above
                        ' leaves it out of the cache with MasterData still Nothing.
                        CacheItemList.Add(item)

                        '// Finalise query
                        item.Finalise(handlingMessage, SQLQueryID)

                    Catch ex As SqlException
                        ' SQL errors go to Finalise in a different argument position from other
                        ' exceptions.
                        item.Finalise(handlingMessage, SQLQueryID, , , ex)
                    Catch ex As Exception
                        item.Finalise(handlingMessage, SQLQueryID, , ex)
                    Finally
                        ' Closes and disposes the connection and adapter whether the fetch worked
                        ' or threw.
                        cn?.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    '// tables with > 1 place in hierarchy must consider how eager or lazy we are with refreshing data so that we limit the number of times a child table may refresh unreleated to the criteria of the higher refresh
                    '// for which all data has been retrieved (at least the top level criteria). Child tables with just one place in the tree traversal can be refreshed freely.

                    If item.Success = False Then Return item


                End If
                ' The max-rows handler runs for both freshly fetched and cached truncated sets.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)
                ' Only 14 filters are passed. Dates, location names and FromLocationID are left
                ' out because the cache lookup already required them to match.
                Return item.ApplyLinq(AddedByUID, AssetModelID, AssetSerialNo, AssetTypeID, ChargeableDispatchOrderID, ConsignmentClientID, DispatchOrderID, ManufacturerID, MovementTypeID, OwnerClientID, ReturnReasonID, ModelGroupID, WorkflowTypeID, ServiceContractID)
            Finally
                ' Invoked even when the show call never ran, because a cache hit skips the fetch
                ' block.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region



#Region " Internal Properties "



#End Region

#Region " Cache Methods "



#End Region

#Region " Get Methods "


#End Region

    End Class

End Namespace

' Serves filtered rows from the usp_GetSalesOrderLine_UndoDispatchApprovalList stored procedure,
' keeping earlier result sets in an in-memory cache so that repeat requests can skip the database.
' Each call to Get first drops expired entries from CacheItemList. It then looks for a cached
' entry whose filters cover the request, and runs the procedure only when none does. Whichever
' entry is chosen, the request filters are applied to it through ApplyLinq. The cache list is
' shared by every call on one API instance, and the database credentials are fixed when the
' instance is constructed.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Interfaces
Imports GALROREN.Common.DAL.Results
Imports GALROREN.Common.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices

Namespace Silos.SalesOrderLine_UndoDispatchApprovalList
Public Class API

#Region "Properties"
    ' Easily configured local cache settings.
    ' The credentials loaded from the Process file configured during setup 
    ' for the attached SQL DB used for all security and config mgmt within the API app
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared cache of fetched result sets; with no backing collection given, BlockingCollection
    ''' uses a ConcurrentQueue, so TryTake removes the oldest entry and Add appends at the end.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_UndoDispatchApprovalList"
#End Region

#Region "Methods"


#Region "Exists - Is the CacheItem stored in the client based cache then comment in"

    ''' <summary>
    ''' Default indexer, so api(id) asks whether an entry with that CacheItemID is cached.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry carries the ID; IDs come from
            ' DateTime.Now.Ticks when an entry is created.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub


#Region "Get"

'''' <summary>
'''' Get records from SalesOrderLine_UndoDispatchApprovalList into the cache
'''' </summary>
'''' <remarks></remarks>
Public Function [Get](Optional AssetModelID as Integer? = Nothing, Optional AssetSerialNo as String = Nothing, Optional AssetTypeID as Integer? = Nothing, Optional DispatchApprovedDate as DateTime? = Nothing, Optional IsInStorage as Boolean = Nothing, Optional IsNotInStorage as Boolean = Nothing, Optional LocationID as Integer? = Nothing, Optional ManufacturerID as Integer? = Nothing, Optional SalesOrderID as Integer? = Nothing, Optional DispatchOrderID as Integer? = Nothing, Optional DispatchApprovedByUID as Integer? = Nothing, Optional HandlingUnitStockLocationName as String = Nothing, Optional RepatAssetDecisionID as Integer? = Nothing, Optional CriticalFailureCategoryID as Integer? = Nothing, Optional ConsignmentClientID as Integer? = Nothing, Optional StockLocationName as String = Nothing) As CacheItem

    ' Starts as an empty entry holding the request filters; it is replaced by a cached entry on a
    ' hit, or filled from the database on a miss.
    Dim c As CacheItem = New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, DispatchApprovedDate, IsInStorage, IsNotInStorage, LocationID, ManufacturerID, SalesOrderID, DispatchOrderID, DispatchApprovedByUID, HandlingUnitStockLocationName, RepatAssetDecisionID, CriticalFailureCategoryID, ConsignmentClientID, StockLocationName)
        c.ProcName = "usp_GetSalesOrderLine_UndoDispatchApprovalList"
        c.RootName = "SalesOrderLine_UndoDispatchApprovalList"
        c.RootDisplayName = "SalesOrderLine_UndoDispatchApprovalList"
        Dim reason as String = Nothing

        ' Stamps the time of the latest data-layer activity before any cache or database work.
        APSV.LastActivityDateTime = DateTime.Now
        
        Try
            
            ' Delete all expired items from CacheItemList before 
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Walks the queue exactly Count times, taking each entry once and re-adding only
                ' those not yet expired, so expired entries fall out and the survivors keep their
                ' order.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Use items in the cache if they are valid. The latest most recently accessed is used first giving
            ' a form of LRU caching
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A result set cut off at MaxRows may be missing rows that other filters would
                ' want, so it is reused only when every filter matches the request exactly.
                If item.IsMaxRows Then
                    If NOT ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                    If NOT ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                    If NOT ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                    If NOT ExactMatch(item.DispatchApprovedDate, DispatchApprovedDate) Then Continue For
                    If NOT ExactMatch(item.IsInStorage, IsInStorage) Then Continue For
                    If NOT ExactMatch(item.IsNotInStorage, IsNotInStorage) Then Continue For
                    If NOT ExactMatch(item.LocationID, LocationID) Then Continue For
                    If NOT ExactMatch(item.ManufacturerID, ManufacturerID) Then Continue For
                    If NOT ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                    If NOT ExactMatch(item.DispatchOrderID, DispatchOrderID) Then Continue For
                    If NOT ExactMatch(item.DispatchApprovedByUID, DispatchApprovedByUID) Then Continue For
                    If NOT ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then Continue For
                    If NOT ExactMatch(item.RepatAssetDecisionID, RepatAssetDecisionID) Then Continue For
                    If NOT ExactMatch(item.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
                    If NOT ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                    If NOT ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                    c = item
                    Exit For
                Else
                    ' A complete result set fetched without a filter holds a superset of what the
                    ' request needs, so a Nothing filter on the entry matches any value. For
                    ' example, an entry cached with LocationID Nothing serves a request for
                    ' LocationID 5, and ApplyLinq then narrows the rows to 5.
                    If item.AssetModelID IsNot Nothing AndAlso Not ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                    If item.AssetSerialNo IsNot Nothing AndAlso Not ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                    If item.AssetTypeID IsNot Nothing AndAlso Not ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                    ' DispatchApprovedDate and DispatchOrderID are not passed to ApplyLinq, so the
                    ' cached rows cannot be narrowed on them later and must match exactly.
                    If Not ExactMatch(item.DispatchApprovedDate, DispatchApprovedDate) Then Continue For
                    ' A cached False flag acts like an unset filter, while a cached True flag
                    ' matches only a request that also passes True.
                    If item.IsInStorage AndAlso item.IsInStorage <> IsInStorage Then Continue For
                    If item.IsNotInStorage AndAlso item.IsNotInStorage <> IsNotInStorage Then Continue For
                    If item.LocationID IsNot Nothing AndAlso Not ExactMatch(item.LocationID, LocationID) Then Continue For
                    If item.ManufacturerID IsNot Nothing AndAlso Not ExactMatch(item.ManufacturerID, ManufacturerID) Then Continue For
                    If item.SalesOrderID IsNot Nothing AndAlso Not ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                    If Not ExactMatch(item.DispatchOrderID, DispatchOrderID) Then Continue For
                    If item.DispatchApprovedByUID IsNot Nothing AndAlso Not ExactMatch(item.DispatchApprovedByUID, DispatchApprovedByUID) Then Continue For
                    If item.HandlingUnitStockLocationName IsNot Nothing AndAlso Not ExactMatch(item.HandlingUnitStockLocationName, HandlingUnitStockLocationName) Then Continue For
                    If item.RepatAssetDecisionID IsNot Nothing AndAlso Not ExactMatch(item.RepatAssetDecisionID, RepatAssetDecisionID) Then Continue For
                    If item.CriticalFailureCategoryID IsNot Nothing AndAlso Not ExactMatch(item.CriticalFailureCategoryID, CriticalFailureCategoryID) Then Continue For
                    If item.ConsignmentClientID IsNot Nothing AndAlso Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then Continue For
                    If item.StockLocationName IsNot Nothing AndAlso Not ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                    c = item
                    Exit For
                End If
            Next

            ' No cached entry matched, so the new entry is filled from the database using the
            ' limits configured for this procedure.
            If c.MasterData is Nothing   
                ' This ID is what the CacheExists indexer looks up.
                c.CacheItemID = DateTime.Now.Ticks
                c.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_UndoDispatchApprovalList)
                c.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_UndoDispatchApprovalList)
                c.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_UndoDispatchApprovalList)
                
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' A separate tick stamp that is handed to Finalise on every outcome, whether the
                ' fetch succeeds or fails.
                Dim id As Long = DateTime.Now.Ticks

                ' Copy the Process SQL parameters as they were loaded when the code was generated
                ' into the request parameters that the web-method call will use
                c.Parameters = c.SQLParameters

                Try
                    
                ' Tell Application that a potentially long running pre task function has now started
                ' and after that, a potentially long-running task has started (DB connect and data retrieval in this case)
                APSV.ShowDALHourGlass?.Invoke()
  
                ' Connect to the SQL server defined in the startup INI file
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed connection becomes an exception, so it reaches Finalise through
                        ' the general Catch below.
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = c.QueryTimeout,
                        .CommandText = c.ProcName}
                    ' The procedure parameters come from the entry built out of the request
                    ' filters.
                    cmd.Parameters.AddRange(c.SQLParameters.ToArray())
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, only the first 500 rows
                    ' are kept and the entry is flagged, which limits how it can be reused.
                    If dt.Rows.Count > c.MaxRows Then 
                        c.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(c.MaxRows).CopyToDataTable
                    End If

                    c.MasterData = dt

                    ' Only an entry whose fetch got this far is cached; any exception before this
                    ' line keeps it out of the list.
                    CacheItemList.Add(c)

                    ' Each of the three outcomes calls Finalise with the same reason and id, and
                    ' only the exception arguments differ, so the entry records whether the fetch
                    ' succeeded.
                    c.Finalise(reason, id, Nothing, Nothing, Nothing, False)

                Catch myException As SqlException
                    c.Finalise(reason, id, Nothing, Nothing, myException, False)

                Catch myException As Exception
                    c.Finalise(reason, id, Nothing, myException, Nothing, False)

                Finally
                    ' The connection and adapter are released whether the fetch succeeded or
                    ' failed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' On failure the entry goes back as it stands, without ApplyLinq, so the caller
                ' can read the error from it.
                If Not c.Success Then
                    Return c
                End If
                
            End If

            ' Lets the application react to truncated data, whether the entry came from the cache
            ' or from a new fetch.
            If c.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(c)

            ' Local Cache cadling will have used existing cache item or obtained a new one OR generate an exception
            ' either way the cache item selected or created in run linq EVEN if using SQL sourced caches
            ' to return data which matches the requestor parameters
            ' Apply linq parameters to master data and return record set
            Return c.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, IsInStorage, IsNotInStorage, LocationID, ManufacturerID, SalesOrderID, DispatchApprovedByUID, HandlingUnitStockLocationName, RepatAssetDecisionID, CriticalFailureCategoryID, ConsignmentClientID, StockLocationName)

        Finally
            ' Runs on every exit path, including cache hits and early returns, so the hourglass
            ' shown before the database call is always hidden.
            APSV.HideDALHourGlass?.Invoke()
        End Try
End Function

#End Region


#End Region

End Class
End Namespace

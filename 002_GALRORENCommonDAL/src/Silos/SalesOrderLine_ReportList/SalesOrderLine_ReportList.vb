' Caches the results of the usp_GetSalesOrderLine_ReportList stored procedure and serves filtered
' views of them. API.Get first drops expired CacheItems. It then looks for a cached item whose
' data covers the request: the same consignment client and date range, and each other ID either
' unset in the cache or equal to the requested one. On a miss it runs the procedure with the
' request's ten parameters, cuts oversized results down to MaxRows and adds the item to the shared
' CacheItemList. Either way, the chosen item's ApplyLinq narrows the rows in memory by the five ID
' filters and returns a new CacheItem, so callers do not get the cached DataTable object itself.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ReportList


Public Class CacheExpiry

End Class

''' <summary>
''' Holds one request's filter values together with the rows fetched for them; inherited members
''' such as MasterData, CacheItemID and ExpiryDateTime carry the cached data and its lifetime.
''' </summary>
Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' Nothing in an ID filter means no restriction on that column in ApplyLinq; ConsignmentClientID
  ''' and the four dates are never filtered in memory, only sent to the procedure and matched
  ''' exactly during cache lookup.
  ''' </summary>
  Public Property ConsignmentClientID As Integer?
  Public Property SalesOrderID As Integer?
  Public Property AssetModelID As Integer?
  Public Property AssetTypeID As Integer?
  Public Property ServiceContractID As Integer?
  Public Property ActualDeliveryDateFrom As Date?
  Public Property ActualDeliveryDateTo As Date?
  Public Property CheckedInDateFrom As Date?
  Public Property CheckedInDateTo As Date?
  Public Property ServiceTypeID As Integer?

  ''' <summary>
  ''' Builds new SqlParameter objects on every read, from the current property values, named after
  ''' the procedure's parameters.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Return New List(Of SqlClient.SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
        DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
        DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
        DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
        DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
        DAL.Helpers.ParameterHelper.CreateParameter("ActualDeliveryDateFrom", SqlDbType.Date, ParameterDirection.Input, ActualDeliveryDateFrom),
        DAL.Helpers.ParameterHelper.CreateParameter("ActualDeliveryDateTo", SqlDbType.Date, ParameterDirection.Input, ActualDeliveryDateTo),
        DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateFrom", SqlDbType.Date, ParameterDirection.Input, CheckedInDateFrom),
        DAL.Helpers.ParameterHelper.CreateParameter("CheckedInDateTo", SqlDbType.Date, ParameterDirection.Input, CheckedInDateTo),
        DAL.Helpers.ParameterHelper.CreateParameter("ServiceTypeID", SqlDbType.Int, ParameterDirection.Input, ServiceTypeID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      'used to hold ALL parameters for Linq queries
      Dim _p As New List(Of SqlClient.SqlParameter)
      _p.AddRange(SQLParameters)
      Return _p
    End Get
  End Property

  Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Sets only the filter values; proc name, expiry settings and data are left for the caller to
  ''' assign.
  ''' </summary>
  Sub New(ConsignmentClientID As Integer?, SalesOrderID As Integer?, AssetModelID As Integer?, AssetTypeID As Integer?, ServiceContractID As Integer?, ActualDeliveryDateFrom As Date?, ActualDeliveryDateTo As Date?, CheckedInDateFrom As Date?, CheckedInDateTo As Date?, ServiceTypeID As Integer?)
    Me.ConsignmentClientID = ConsignmentClientID
    Me.SalesOrderID = SalesOrderID
    Me.AssetModelID = AssetModelID
    Me.AssetTypeID = AssetTypeID
    Me.ServiceContractID = ServiceContractID
    Me.ActualDeliveryDateFrom = ActualDeliveryDateFrom
    Me.ActualDeliveryDateTo = ActualDeliveryDateTo
    Me.CheckedInDateFrom = CheckedInDateFrom
    Me.CheckedInDateTo = CheckedInDateTo
    Me.ServiceTypeID = ServiceTypeID
  End Sub

  ''' <summary>
  ''' Produces a new CacheItem describing the caller's request, with MasterData holding the matching
  ''' subset of this item's rows. Example: a cached item for ConsignmentClientID 5 with no
  ''' SalesOrderID, asked for SalesOrderID 42, returns only rows whose SALESORDERID is 42.
  ''' </summary>
  Public Function ApplyLinq(SalesOrderID As Integer?, AssetModelID As Integer?, AssetTypeID As Integer?, ServiceContractID As Integer?, ServiceTypeID As Integer?) As CacheItem
    ' The constructor first copies this item's own values; the With block then overwrites the five
    ' ID filters with the requested ones and copies the cache metadata, so the lambda below
    ' filters by the request rather than by how the cached data was fetched.
    Dim item As New CacheItem(ConsignmentClientID, Me.SalesOrderID, Me.AssetModelID, Me.AssetTypeID, Me.ServiceContractID, ActualDeliveryDateFrom, ActualDeliveryDateTo, CheckedInDateFrom, CheckedInDateTo, Me.ServiceTypeID) With {
     .SalesOrderID = SalesOrderID,
     .AssetModelID = AssetModelID,
     .AssetTypeID = AssetTypeID,
     .ServiceContractID = ServiceContractID,
     .ServiceTypeID = ServiceTypeID,
     .CacheItemID = CacheItemID,
     .CacheExpiryMins = CacheExpiryMins,
     .ExpiryDateTime = ExpiryDateTime,
     .ProcName = ProcName,
     .RootName = RootName,
     .RootDisplayName = RootDisplayName,
     .IsMaxRows = IsMaxRows
    }
    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        ' A filter set to Nothing passes every row; each non-Nothing filter must equal the row's
        ' column, and all of them must hold together.
        rows = MasterData.AsEnumerable().
      Where(
        Function(row)
          Return (If(item.SalesOrderID IsNot Nothing, item.SalesOrderID = row.Field(Of Integer?)(Fields.SALESORDERID), True)) AndAlso
           (If(item.AssetModelID IsNot Nothing, item.AssetModelID = row.Field(Of Integer?)(Fields.ASSETMODELID), True)) AndAlso
           (If(item.AssetTypeID IsNot Nothing, item.AssetTypeID = row.Field(Of Integer?)(Fields.ASSETTYPEID), True)) AndAlso
           (If(item.ServiceContractID IsNot Nothing, item.ServiceContractID = row.Field(Of Integer?)(Fields.SERVICECONTRACTID), True)) AndAlso
           (If(item.ServiceTypeID IsNot Nothing, item.ServiceTypeID = row.Field(Of Integer?)(Fields.SERVICETYPEID), True))
        End Function).
      Select(Function(row) row).ToList()
      Catch ex As Exception
        ' Wraps any failure while evaluating the filters, such as a missing column or a type
        ' mismatch in Field, with a message naming this report list.
        Throw New Exception("Linq filtering exception for SalesOrderLine_ReportList", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so the no-match case takes the Else branch
      ' instead.
      If rows IsNot Nothing AndAlso rows.Count > 0 Then
        item.MasterData = rows.CopyToDataTable
      Else
        ' Clone copies the schema without rows, giving callers an empty table that still has the
        ' expected columns.
        item.MasterData = MasterData.Clone()
      End If
    Else
      ' Copy duplicates schema and rows, so the returned item does not share the cached table.
      item.MasterData = MasterData.Copy()
    End If
    Return item
  End Function

End Class

''' <summary>
''' Entry point for this report list: each instance owns its own cache, filled lazily by Get and
''' held in a BlockingCollection.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    MyBase.New()
    _appDbCredentials = appDbCredentials
    ' Don't try to load cached data.
    ' Let the first call populate the cache
  End Sub

  ' 0. we want the cached list to be available to the whole DAL layer (Friend)
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_ReportList"

  ''' <summary>
  ''' Default indexed property: True only when exactly one cached item has the given ID, so a
  ''' missing ID and a duplicated one both give False. IDs come from Date.Now.Ticks at fetch time.
  ''' </summary>
  Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Returns the report rows for the given filters, reusing a cached item that covers the request
  ''' or calling the stored procedure otherwise; if the fetch fails, the unfiltered item is returned
  ''' so the caller can check Success.
  ''' </summary>
  Public Function [Get](
    Optional ConsignmentClientID As Integer? = Nothing,
    Optional SalesOrderID As Integer? = Nothing,
    Optional AssetModelID As Integer? = Nothing,
    Optional AssetTypeID As Integer? = Nothing,
    Optional ServiceContractID As Integer? = Nothing,
    Optional ActualDeliveryDateFrom As Date? = Nothing,
    Optional ActualDeliveryDateTo As Date? = Nothing,
    Optional CheckedInDateFrom As Date? = Nothing,
    Optional CheckedInDateTo As Date? = Nothing,
    Optional ServiceTypeID As Integer? = Nothing
  ) As CacheItem

    ' create a new cache item based on the proc to be called
    ' (sets the proc & other properties);
    ' if the cache exists the gets data from there
    Dim currentItem As New CacheItem(ConsignmentClientID, SalesOrderID, AssetModelID, AssetTypeID, ServiceContractID,
    ActualDeliveryDateFrom, ActualDeliveryDateTo, CheckedInDateFrom, CheckedInDateTo, ServiceTypeID) With {
      .ProcName = "usp_GetSalesOrderLine_ReportList",
      .RootName = "SalesOrderLine_ReportList",
      .RootDisplayName = "SalesOrderLine_ReportList"
    }

    ' the next step is simply to check to see if the data we want has
    ' already been provided by an existing cache item

    ' 1. user name for Finalise routine (later)
    Dim userName As String = Nothing

    ' 2. mark last DB activity date/time
    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try

      ' 3. remove expired cache items before we start
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' Each pass takes one item and puts it back only if it has not yet expired. The default
        ' BlockingCollection is queue-ordered, so re-added items go to the back and Count passes
        ' visit each item once. If TryTake gets nothing, AndAlso skips the expiry check on the
        ' Nothing item.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      ' 4. now we look for the cache item to use
      ' NB any pre-existing expired items will have been ejected by now
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' first, handle a MAXROWS condition recorded against an item
        If cachedItem.IsMaxRows Then
          ' only use the MAXROWS item if the parameters match
          If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceContractID, ServiceContractID) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateFrom, ActualDeliveryDateFrom) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateTo, ActualDeliveryDateTo) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateFrom, CheckedInDateFrom) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateTo, CheckedInDateTo) OrElse
            Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceTypeID, ServiceTypeID) _
          Then
            ' Skip this truncated item: its rows are only the first MaxRows of its own query, so
            ' they cannot stand in for a different filter set.
            Continue For
          Else
            ' Every parameter matches, so the truncated rows answer this very request; the MaxRows
            ' hook still fires below.
            currentItem = cachedItem
            Exit For
          End If
        End If
        ' next we look for a "parent" cache item within the filtering "tree" that can be used
        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then ' parent
          ' An unset SalesOrderID in the cached item means it holds rows for all sales orders, so
          ' it can serve any requested SalesOrderID, and ApplyLinq narrows them later. A cached
          ' item filtered to SalesOrderID 42 passes only if ExactMatch accepts 42 against the
          ' requested value. The same rule applies to the asset model, asset type, service
          ' contract and service type checks.
          If Not cachedItem.SalesOrderID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then ' child
            If Not cachedItem.AssetModelID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then ' child
              If Not cachedItem.AssetTypeID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then ' child
                If Not cachedItem.ServiceContractID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceContractID, ServiceContractID) Then ' child
                  ' The date ranges are not filtered in ApplyLinq, so all four must match the
                  ' cached item exactly; unlike the IDs, they have no HasValue escape.
                  If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateFrom, ActualDeliveryDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ActualDeliveryDateTo, ActualDeliveryDateTo) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateFrom, CheckedInDateFrom) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.CheckedInDateTo, CheckedInDateTo) Then
                    If Not cachedItem.ServiceTypeID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.ServiceTypeID, ServiceTypeID) Then ' child
                      ' Because of the descending order, the covering item with the latest
                      ' ExpiryDateTime is the one chosen.
                      currentItem = cachedItem
                      Exit For
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      Next

      ' ensure we have data (if required)
      If currentItem.MasterData Is Nothing Then

        ' A newly built item has no MasterData, so this block runs only on a cache miss; the tick
        ' count becomes the ID that CacheExists looks up.
        currentItem.CacheItemID = Date.Now.Ticks
        ' assign the query timeout, cache expiry & max rows
        currentItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReportList)
        currentItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReportList)
        ' MaxRows may be Nothing, which turns off the truncation check below.
        currentItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ReportList)

        Dim dlconn As New Framework.Connection
        Dim dlcmd As SqlClient.SqlCommand
        Dim dladp As New SqlClient.SqlDataAdapter
        Dim dlds As New DataTable

        ' Passed to Finalise to tag this database trip.
        Dim trackingID As Long = Date.Now.Ticks
        ' Stores its own parameter set on the item. The command gets another set built by a second
        ' read of SQLParameters, since a SqlParameter already in one collection cannot be added to
        ' a second.
        currentItem.Parameters = currentItem.SQLParameters

        Try
          ' open connection
          GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
          ' OpenConn reports failure by returning False, so the error is raised here to reach the
          ' general Catch and be recorded by Finalise.
          If Not dlconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dlconn.ConnectionError)

          ' SQL command
          dlcmd = New SqlClient.SqlCommand With {
            .Connection = dlconn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = currentItem.QueryTimeout,
            .CommandText = currentItem.ProcName
          }
          ' command parameters
          dlcmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
          ' adapter
          dladp.SelectCommand = dlcmd
          ' fill data table
          dlds.BeginLoadData()
          ' Between BeginLoadData and EndLoadData, notifications, index maintenance and
          ' constraints are suspended while the adapter adds rows.
          dladp.Fill(dlds)
          dlds.EndLoadData()

          ' check for maximum rows returned
          Dim rowCount As Integer = dlds.Rows.Count
          ' Only a count above MaxRows is flagged. Example: with MaxRows 1000, 1001 returned rows
          ' set IsMaxRows and keep the first 1000, while exactly 1000 rows are stored as a
          ' complete result.
          If currentItem.MaxRows IsNot Nothing AndAlso rowCount > currentItem.MaxRows Then
            ' mark as a partial cache item if the number of rows returned matches the MAXROWS return
            currentItem.IsMaxRows = True
            ' and truncate the table to save space
            dlds = dlds.AsEnumerable.Take(currentItem.MaxRows.Value).CopyToDataTable
          End If

          ' if we get this far the query was successful
          currentItem.MasterData = dlds
          ' add the new item to the cache
          CacheItemList.Add(currentItem)

          ' record the successful trip
          currentItem.Finalise(userName, trackingID, Nothing, Nothing, Nothing, False)

        Catch sqlex As SqlClient.SqlException
          ' ideally we want to record the failed trip
          currentItem.Finalise(userName, trackingID, Nothing, Nothing, sqlex, False)
        Catch ex As Exception
          ' ideally we want to record the failed trip
          currentItem.Finalise(userName, trackingID, Nothing, ex, Nothing, False)
        Finally
          ' close & dispose of the connection
          dlconn?.CloseConn()
          dlconn.Dispose()

          ' dispose of the adapter
          dladp.Dispose()
        End Try
        ' A failed fetch returns the item as it is, skipping both the MaxRows hook and ApplyLinq.
        If Not currentItem.Success Then
          Return currentItem
        End If

      End If

      If currentItem.IsMaxRows Then
        ' Lets the application react to truncated data; this runs for cache hits as well as fresh
        ' fetches.
        GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentItem)
      End If

      ' return result data
      Return currentItem.ApplyLinq(SalesOrderID, AssetModelID, AssetTypeID, ServiceContractID, ServiceTypeID)

    Finally
      ' Runs on every exit from Get, including cache hits, early returns and exceptions.
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

End Namespace

' Serves a list of sales order loads from an in-memory cache of stored procedure results, querying
' the database only when no cached result can answer the request. Each call to Get first drops
' expired entries and then searches the remaining ones for a reusable match. If none is found, it
' runs usp_GetSalesOrderLoad_List with all nine inputs, caps the rows at the configured maximum
' and stores the result. On success the caller gets a new item from ApplyLinq, narrowed by
' haulier, haulier type and load type, so the stored entry keeps its wider rows for later calls.
' CacheItem holds the inputs and builds the SQL parameters, and Fields names the result columns
' the filter reads.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLoad_List

  Public Class API

    ''' <summary>
    ''' Used to open a new connection each time Get has to query the database; nothing else in this
    ''' class reads it.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Shared store for every cached result this instance holds. Get purges it with a TryTake and
    ''' Add cycle, adds to it after a successful fetch, and CacheExists reads it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrderLoad_List"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one cached item has this id, so both zero matches and
    ''' duplicate ids give False. As the default property, it can be read as api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <param name="HaulierID">Allows filtering from cache (client side) by the Filter Data Field of the same name.</param>
    ''' <param name="HaulierTypeID">Allows filtering from cache (client side) by the Filter Data Field of the same name.</param>
    ''' <param name="LoadTypeID">Allows filtering from cache (client side) by the Filter Data Field of the same name.</param>
    Public Function [Get](Optional FilterSalesOrderID As Integer? = Nothing, Optional HaulierID As Integer? = Nothing, Optional HaulierTypeID As Integer? = Nothing, Optional LoadNo As Integer? = Nothing, Optional LoadTypeID As Integer? = Nothing, Optional FilterConsignmentClientID As Integer? = Nothing, Optional FilterSalesOrderLoadStatusID As Integer? = Nothing, Optional ScheduledDeliveryDateFrom As Date? = Nothing, Optional ScheduledDeliveryDateTo As Date? = Nothing) As CacheItem

      ' Holds the requested inputs. It is replaced by an existing entry if one can answer the
      ' request, and otherwise becomes the new entry.
      Dim returnCacheItem As New CacheItem(FilterSalesOrderID, HaulierID, HaulierTypeID, LoadNo, LoadTypeID, FilterConsignmentClientID, FilterSalesOrderLoadStatusID, ScheduledDeliveryDateFrom, ScheduledDeliveryDateTo)
      returnCacheItem.ProcName = "usp_GetSalesOrderLoad_List"
      returnCacheItem.RootName = "SalesOrderLoad_List"
      returnCacheItem.RootDisplayName = "SalesOrderLoad_List"

      ' Never assigned below, so each Finalise call receives Nothing for it.
      Dim pmeProcName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now()

      Try

        'Ensure there are no stale cache items
        For i As Integer = 1 To CacheItemList.Count
          ' The loop runs once for each item counted at the start. Each pass removes one item and
          ' adds it back only if its ExpiryDateTime is still in the future. The default backing
          ' store of a BlockingCollection is a queue, so re-added items go to the back, and every
          ' item is checked once.
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now() Then CacheItemList.Add(expiredItem)
        Next

        ' Newest expiry first, so when several entries qualify, the most recently stored one wins.
        For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated result may be missing rows, so it is reused only when all nine inputs
          ' match exactly.
          If existingItem.IsMaxRows Then 'Return max rows only if the exact inputs 
            If GeneralHelpers.ExactMatch(existingItem.FilterSalesOrderID, FilterSalesOrderID) AndAlso GeneralHelpers.ExactMatch(existingItem.HaulierID, HaulierID) AndAlso GeneralHelpers.ExactMatch(existingItem.HaulierTypeID, HaulierTypeID) AndAlso GeneralHelpers.ExactMatch(existingItem.LoadNo, LoadNo) AndAlso GeneralHelpers.ExactMatch(existingItem.LoadTypeID, LoadTypeID) AndAlso GeneralHelpers.ExactMatch(existingItem.FilterConsignmentClientID, FilterConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(existingItem.FilterSalesOrderLoadStatusID, FilterSalesOrderLoadStatusID) AndAlso GeneralHelpers.ExactMatch(existingItem.ScheduledDeliveryDateFrom, ScheduledDeliveryDateFrom) AndAlso GeneralHelpers.ExactMatch(existingItem.ScheduledDeliveryDateTo, ScheduledDeliveryDateTo) Then
              returnCacheItem = existingItem
              Exit For
            End If
          Else 'Return if the client side (Linq filters) filters can provide a valid result (Note:  The values would either need to not be filtered or match
            ' A complete result can be narrowed later by ApplyLinq. If the entry was fetched
            ' without a haulier, haulier type or load type value, any requested value for that
            ' field is accepted; if the entry has a value, the request must match it. The other
            ' six inputs were applied by the procedure and must match exactly. Example: an entry
            ' with HaulierID Nothing is reused for a request with HaulierID 5, then filtered down
            ' to haulier 5.
            If GeneralHelpers.ExactMatch(existingItem.FilterSalesOrderID, FilterSalesOrderID) AndAlso (Not existingItem.HaulierID.HasValue OrElse GeneralHelpers.ExactMatch(existingItem.HaulierID, HaulierID)) AndAlso (Not existingItem.HaulierTypeID.HasValue OrElse GeneralHelpers.ExactMatch(existingItem.HaulierTypeID, HaulierTypeID)) AndAlso GeneralHelpers.ExactMatch(existingItem.LoadNo, LoadNo) AndAlso (Not existingItem.LoadTypeID.HasValue OrElse GeneralHelpers.ExactMatch(existingItem.LoadTypeID, LoadTypeID)) AndAlso GeneralHelpers.ExactMatch(existingItem.FilterConsignmentClientID, FilterConsignmentClientID) AndAlso GeneralHelpers.ExactMatch(existingItem.FilterSalesOrderLoadStatusID, FilterSalesOrderLoadStatusID) AndAlso GeneralHelpers.ExactMatch(existingItem.ScheduledDeliveryDateFrom, ScheduledDeliveryDateFrom) AndAlso GeneralHelpers.ExactMatch(existingItem.ScheduledDeliveryDateTo, ScheduledDeliveryDateTo) Then
              returnCacheItem = existingItem
              Exit For
            End If
          End If
        Next

        ' MasterData is still Nothing only when no cached entry was chosen, which means the
        ' database must be queried.
        If returnCacheItem.MasterData Is Nothing Then

          ' Tick count of the current time, which serves as the id that CacheExists looks up.
          returnCacheItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, cache lifetime and row cap are all read per procedure from the data layer
          ' before the query runs.
          returnCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_List)
          returnCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_List)
          returnCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLoad_List)

          Dim conn As New Framework.Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim pmeExecutionID As Long = DateTime.Now.Ticks


          ' Stores one list for the item's record. The getter builds a fresh list on every read,
          ' and a separate read supplies the command below.
          returnCacheItem.Parameters = returnCacheItem.SQLParameters

          Try

            If APSV.ShowDALHourGlass IsNot Nothing Then
              APSV.ShowDALHourGlass.Invoke()
            End If

            ' A failed open raises an exception carrying the connection's error text. The general
            ' Catch below records it through Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand() With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = returnCacheItem.QueryTimeout,
              .CommandText = returnCacheItem.ProcName
            }

            cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray())
            da.SelectCommand = cmd

            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' Example: with MaxRows 500 and 620 returned rows, IsMaxRows becomes True and only the
            ' first 500 rows are kept. Such an entry is later reused only for an exact input
            ' match.
            If dt.Rows.Count > returnCacheItem.MaxRows Then
              returnCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable().Take(returnCacheItem.MaxRows).CopyToDataTable()
            End If


            returnCacheItem.MasterData = dt

            ' Added only after a successful fill, so a failed query is never cached.
            CacheItemList.Add(returnCacheItem)

            ' No exception is passed on success. The handlers below put a SqlException in the
            ' fifth argument and any other exception in the fourth.
            returnCacheItem.Finalise(pmeProcName, pmeExecutionID, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            returnCacheItem.Finalise(pmeProcName, pmeExecutionID, Nothing, Nothing, ex, False)
          Catch ex As Exception
            returnCacheItem.Finalise(pmeProcName, pmeExecutionID, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether or not the query failed, so the connection and adapter are released on
            ' every path.
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            da.Dispose()

          End Try

          ' A failed fetch is returned as is, without filtering. Its MasterData was never set.
          If Not returnCacheItem.Success Then
            Return returnCacheItem 'Return unsuccessful cache item.
          End If

        End If

        ' Fires for a fresh truncated result and also for a reused one, so the handler sees every
        ' capped response.
        If returnCacheItem.IsMaxRows Then
          If APSV.HandleDALIsMaxRows IsNot Nothing Then
            APSV.HandleDALIsMaxRows.Invoke(returnCacheItem)
          End If
        End If

        'Filter by Linq all parameters except for Filter Parameters to maintain the cache item for subsequent filtering.
        Return returnCacheItem.ApplyLinq(HaulierID, HaulierTypeID, LoadTypeID)

      Finally
        ' The outer Finally runs on every exit, including the early failure return. It also runs
        ' on a cache hit, when the hourglass was never shown.
        If APSV.HideDALHourGlass IsNot Nothing Then
          APSV.HideDALHourGlass.Invoke()
        End If
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' One query's inputs together with the cache state inherited from Framework.CacheItem. Get
  ''' matches entries by these inputs, and ApplyLinq filters entries on them.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

      Public Property FilterSalesOrderID As Integer?

      Public Property HaulierID As Integer?

      Public Property HaulierTypeID As Integer?

      Public Property LoadNo As Integer?

      Public Property LoadTypeID As Integer?

      Public Property FilterConsignmentClientID As Integer?

      Public Property FilterSalesOrderLoadStatusID As Integer?

      Public Property ScheduledDeliveryDateFrom As Date?

      Public Property ScheduledDeliveryDateTo As Date?

    ''' <summary>
    ''' Nine input parameters named after the procedure's inputs. The two date bounds are typed Date
    ''' and the rest Int. A new list is built on every read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim returnSQLParameterList As New List(Of SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("FilterSalesOrderID", SqlDbType.Int, ParameterDirection.Input, FilterSalesOrderID),
          DAL.Helpers.ParameterHelper.CreateParameter("HaulierID", SqlDbType.Int, ParameterDirection.Input, HaulierID),
          DAL.Helpers.ParameterHelper.CreateParameter("HaulierTypeID", SqlDbType.Int, ParameterDirection.Input, HaulierTypeID),
          DAL.Helpers.ParameterHelper.CreateParameter("LoadNo", SqlDbType.Int, ParameterDirection.Input, LoadNo),
          DAL.Helpers.ParameterHelper.CreateParameter("LoadTypeID", SqlDbType.Int, ParameterDirection.Input, LoadTypeID),
          DAL.Helpers.ParameterHelper.CreateParameter("FilterConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, FilterConsignmentClientID),
          DAL.Helpers.ParameterHelper.CreateParameter("FilterSalesOrderLoadStatusID", SqlDbType.Int, ParameterDirection.Input, FilterSalesOrderLoadStatusID),
          DAL.Helpers.ParameterHelper.CreateParameter("ScheduledDeliveryDateFrom", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDateFrom),
          DAL.Helpers.ParameterHelper.CreateParameter("ScheduledDeliveryDateTo", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDateTo)
          }
        Return returnSQLParameterList
      End Get
    End Property

    ''' <summary>
    ''' Starts from a copy of all nine SQL parameters, so the list is never empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim returnParam As New List(Of SqlParameter)
        returnParam.AddRange(SQLParameters)
        'linq all params
        Return returnParam
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(FilterSalesOrderID As Integer?, HaulierID As Integer?, HaulierTypeID As Integer?, LoadNo As Integer?, LoadTypeID As Integer?, FilterConsignmentClientID As Integer?, FilterSalesOrderLoadStatusID As Integer?, ScheduledDeliveryDateFrom As Date?, ScheduledDeliveryDateTo As Date?)
      Me.FilterSalesOrderID = FilterSalesOrderID
      Me.HaulierID = HaulierID
      Me.HaulierTypeID = HaulierTypeID
      Me.LoadNo = LoadNo
      Me.LoadTypeID = LoadTypeID
      Me.FilterConsignmentClientID = FilterConsignmentClientID
      Me.FilterSalesOrderLoadStatusID = FilterSalesOrderLoadStatusID
      Me.ScheduledDeliveryDateFrom = ScheduledDeliveryDateFrom
      Me.ScheduledDeliveryDateTo = ScheduledDeliveryDateTo
    End Sub

    ''' <summary>
    ''' Copies this entry's own inputs into a new item, then replaces only the three client-side
    ''' filters with the requested values. The stored entry is left unchanged and can serve later
    ''' requests.
    ''' </summary>
    Public Function ApplyLinq(HaulierID As Integer?, HaulierTypeID As Integer?, LoadTypeID As Integer?) As CacheItem
      'Filter by Linq all parameters except for Filter Parameters to maintain the cache item for subsequent filtering.
      Dim returnCacheItem As New CacheItem(FilterSalesOrderID, Me.HaulierID, Me.HaulierTypeID, LoadNo, Me.LoadTypeID, FilterConsignmentClientID, FilterSalesOrderLoadStatusID, ScheduledDeliveryDateFrom, ScheduledDeliveryDateTo)
      returnCacheItem.HaulierID = HaulierID
      returnCacheItem.HaulierTypeID = HaulierTypeID
      returnCacheItem.LoadTypeID = LoadTypeID
      ' Carries the entry's id, expiry, procedure and truncation flag across, so the caller sees
      ' the same cache metadata as the stored entry.
      returnCacheItem.CacheItemID = CacheItemID
      returnCacheItem.CacheExpiryMins = CacheExpiryMins
      returnCacheItem.ExpiryDateTime = ExpiryDateTime
      returnCacheItem.ProcName = ProcName
      returnCacheItem.RootName = RootName
      returnCacheItem.RootDisplayName = RootDisplayName
      returnCacheItem.IsMaxRows = IsMaxRows
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim results As IEnumerable(Of DataRow)
        Try
          ' A filter whose requested value is Nothing lets every row through. Otherwise the row's
          ' column must equal it, and rows with a null column fail that comparison. Example:
          ' HaulierID 5 with the other two Nothing keeps only rows whose HAULIERID is 5.
          results = (From row In MasterData
                          Where (returnCacheItem.HaulierID Is Nothing OrElse row.Field(Of Integer?)(Fields.HAULIERID) = returnCacheItem.HaulierID) AndAlso
                      (returnCacheItem.HaulierTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.HAULIERTYPEID) = returnCacheItem.HaulierTypeID) AndAlso
                              (returnCacheItem.LoadTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.LOADTYPEID) = returnCacheItem.LoadTypeID)
                    Select row).ToList()
        Catch ex As Exception
          ' Wraps any failure, such as a missing column or a type mismatch, with the list name
          ' while keeping the original as the inner exception.
          Throw New Exception("Linq filtering exception for SalesOrderLoad_List", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so an empty result gets a schema-only clone
        ' instead.
        If results IsNot Nothing AndAlso results.Count > 0 Then
          returnCacheItem.MasterData = results.CopyToDataTable()
        Else
          returnCacheItem.MasterData = MasterData.Clone() 'No rows - provide a table as a scaffold.
        End If
      Else
        returnCacheItem.MasterData = MasterData.Copy()
      End If
      Return returnCacheItem
    End Function

  End Class

  ''' <summary>
  ''' Upper-case column names of the result set. ApplyLinq reads only HAULIERID, HAULIERTYPEID and
  ''' LOADTYPEID; the rest are names for callers.
  ''' </summary>
  Public Module Fields

    Public DRIVERNAME As String = "DRIVERNAME"
    Public FILTERSALESORDERID As String = "FILTERSALESORDERID"
    Public HAULIERBOOKINGREF As String = "HAULIERBOOKINGREF"
    Public HAULIERID As String = "HAULIERID"
    Public HAULIERNAME As String = "HAULIERNAME"
    Public HAULIERTYPEID As String = "HAULIERTYPEID"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public LOADNO As String = "LOADNO"
    Public LOADTYPEID As String = "LOADTYPEID"
    Public LOADTYPENAME As String = "LOADTYPENAME"
    Public SALESORDERCOUNT As String = "SALESORDERCOUNT"
    Public SALESORDERLOADID As String = "SALESORDERLOADID"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public FILTERCONSIGNMENTCLIENTID As String = "FILTERCONSIGNMENTCLIENTID"
    Public SALESORDERLOADSTATUSNAME As String = "SALESORDERLOADSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public SCHEDULEDCOLLECTIONDATE As String = "SCHEDULEDCOLLECTIONDATE"
    Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
    Public HAULIERTYPENAME As String = "HAULIERTYPENAME"
    Public FILTERSALESORDERLOADSTATUSID As String = "FILTERSALESORDERLOADSTATUSID"
    Public ORIGINATORCLIENTNAMETEXT As String = "ORIGINATORCLIENTNAMETEXT"

  End Module

End Namespace

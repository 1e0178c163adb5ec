' Caches the results of the usp_GetSalesOrderLine_AssetMatchTypeID stored procedure, keyed on six
' filter values. CacheItem holds those filters and turns them into SQL parameters, and Fields
' names the columns of the returned table. API.Get first drops expired entries from the shared
' CacheItemList, then looks for an entry with the same filters, and calls the database only when
' none is found. A fresh result is trimmed to the configured row limit, added to the list and
' finalised with timing and any error. The host's hourglass and max-rows callbacks are raised
' around the call.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

Namespace Silos.SalesOrderLine_AssetMatchTypeID

''' <summary>
''' One cached query: the filter values it was run with, plus the result table, expiry and status
''' from the base class that API.Get reads and sets.
''' </summary>
Public Class CacheItem
  Inherits DAL.Framework.CacheItem

  Public Property AssetSerialNo As String
  Public Property AssetTypeID As Integer?
  Public Property BadgeClientID As Integer?
  Public Property LabelClientID As Integer?
  Public Property SalesOrderID As Integer?
  Public Property DuplicateText As String

  ''' <summary>
  ''' Builds a new list on every read, using the same names and order as the procedure's parameters;
  ''' null filters are passed to CreateParameter as they are.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.Add(CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
      params.Add(CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
      params.Add(CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
      params.Add(CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID))
      params.Add(CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
      params.Add(CreateParameter("DuplicateText", SqlDbType.VarChar, ParameterDirection.Input, DuplicateText))
      Return params
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list holding the entries of a new SQLParameters read.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Arguments follow the same order as the Get signature and SQLParameters, so API.Get can pass
  ''' its filters straight through.
  ''' </summary>
  Public Sub New(
    ByVal AssetSerialNo As String,
    ByVal AssetTypeID As Integer?,
    ByVal BadgeClientID As Integer?,
    ByVal LabelClientID As Integer?,
    ByVal SalesOrderID As Integer?,
    ByVal DuplicateText As String
    )
    Me.AssetSerialNo = AssetSerialNo
    Me.AssetTypeID = AssetTypeID
    Me.BadgeClientID = BadgeClientID
    Me.LabelClientID = LabelClientID
    Me.SalesOrderID = SalesOrderID
    Me.DuplicateText = DuplicateText
  End Sub

End Class

''' <summary>
''' Column names of the table the procedure returns, for reading rows by name in the same way Get
''' reads the security silo's Fields.
''' </summary>
Public Module Fields
  Public ASSETID As String = "ASSETID"
  Public ASSETID_MANUFACTURERSERIALNO As String = "ASSETID_MANUFACTURERSERIALNO"
  Public ASSETID_MODULESERIALNO As String = "ASSETID_MODULESERIALNO"
  Public ASSETMATCHTYPEID As String = "ASSETMATCHTYPEID"
  Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
  Public ASSETSERIALNO As String = "ASSETSERIALNO"
  Public ASSETTYPEID As String = "ASSETTYPEID"
  Public BADGECLIENTID As String = "BADGECLIENTID"
  Public COMPOSITEASSETMODELID As String = "COMPOSITEASSETMODELID"
  Public COMPOSITEASSETTYPEID As String = "COMPOSITEASSETTYPEID"
  Public COMPOSITEMANUFACTURERID As String = "COMPOSITEMANUFACTURERID"
  Public COMPOSITEMANUFACTUREYEAR As String = "COMPOSITEMANUFACTUREYEAR"
  Public LABELCLIENTID As String = "LABELCLIENTID"
  Public SALESORDERID As String = "SALESORDERID"
  Public SALESORDERLINEID As String = "SALESORDERLINEID"
  Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  Public COMPOSITECONSIGNMENTCLIENTID As String = "COMPOSITECONSIGNMENTCLIENTID"
  Public COMPOSITESALESORDERID As String = "COMPOSITESALESORDERID"
  Public SUGGESTEDOWNERCLIENTID As String = "SUGGESTEDOWNERCLIENTID"
  Public DUPLICATETEXT As String = "DUPLICATETEXT"
End Module

''' <summary>
''' Owns the in-memory cache for this procedure, and every Get call on one instance shares its
''' CacheItemList.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "SalesOrderLine_AssetMatchTypeID"

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
    Me._appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' True only when exactly one cached item carries this ID; each ID is the tick count taken when
  ''' that item was first queried.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item As CacheItem) As Boolean
                                   Return item.CacheItemID = id
                                 End Function).Count = 1
    End Get
  End Property

  Public Function [Get](
                 Optional AssetSerialNo As String = Nothing,
                 Optional AssetTypeID As Integer? = Nothing,
                 Optional BadgeClientID As Integer? = Nothing,
                 Optional LabelClientID As Integer? = Nothing,
                 Optional SalesOrderID As Integer? = Nothing,
                 Optional DuplicateText As String = Nothing,
                 Optional WebUID As Integer? = Nothing
               ) As CacheItem

    ' Built up front so that an early return still hands back an item carrying the filters and
    ' procedure names; it is replaced below when a cached match exists.
    Dim CI As New CacheItem(AssetSerialNo, AssetTypeID, BadgeClientID, LabelClientID, SalesOrderID, DuplicateText)
    CI.ProcName = "usp_GetSalesOrderLine_AssetMatchTypeID"
    CI.RootName = "SalesOrderLine_AssetMatchTypeID"
    CI.RootDisplayName = "SalesOrderLine_AssetMatchTypeID"

    Dim compositeUsername As String = Nothing
    Common.Helpers.APSV.LastActivityDateTime = Date.Now()

    Try
      ' In web mode a caller must identify itself; without a WebUID the item is finalised at once
      ' and no query runs.
      If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
        CI.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return CI
      End If

      ' The user record supplies the composite user name that Finalise records; a failed lookup
      ' ends the call with that lookup's error message.
      If WebUID.HasValue Then
        Dim webCI As Framework.CacheItem = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not webCI.Success Then
          CI.Finalise(compositeUsername, Nothing, webCI.ExtendedErrorMessage, Nothing, Nothing, False)
          Return CI
        Else
          compositeUsername = webCI.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      ' Passes once over the current count: each item is taken off and put back only if it has not
      ' expired, so stale entries drop out. With 3 items, one of them expired, 2 remain.
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now() Then CacheItemList.Add(item)
      Next

      ' Latest expiry first, so the most recently cached match wins.
      For Each item As CacheItem In From cacheItems In CacheItemList Order By cacheItems.ExpiryDateTime Descending
        ' An item that was cut at the row limit is reused only when every filter matches through
        ' ExactMatch; otherwise it is skipped without trying the looser test below.
        If item.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) _
          OrElse Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) _
          OrElse Not GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID) _
          OrElse Not GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID) _
          OrElse Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) _
          OrElse Not GeneralHelpers.ExactMatch(item.DuplicateText, DuplicateText) _
          Then
            Continue For
          Else
            CI = item
            Exit For
          End If
        End If
        ' Other items are compared with VB string equality for the two text filters, under which
        ' Nothing and an empty string count as equal, and with ExactMatch for the numbers.
        If item.AssetSerialNo = AssetSerialNo _
        AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) _
        AndAlso GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID) _
        AndAlso GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID) _
        AndAlso GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) _
        AndAlso item.DuplicateText = DuplicateText _
        Then
          CI = item
          Exit For
        End If
      Next

      ' Items enter the list only after MasterData is set, so Nothing here means no cached match
      ' was found and the database must be queried.
      If CI.MasterData Is Nothing Then
        ' The tick count doubles as the cache ID that CacheExists looks up.
        CI.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry and row limit come from per-procedure settings in the data layer.
        CI.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetMatchTypeID)
        CI.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetMatchTypeID)
        CI.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_AssetMatchTypeID)

        Dim DB As New Framework.Connection
        Dim comm As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable

        Dim procResultTicks As Long = Date.Now.Ticks
        ' Kept on the item for Finalise; the command gets its own list from a separate read below.
        CI.Parameters = CI.SQLParameters

        Try
          Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
          If Not DB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(DB.ConnectionError)
          End If
          comm = New SqlClient.SqlCommand With {
                   .Connection = DB.Conn,
                   .CommandType = CommandType.StoredProcedure,
                   .CommandTimeout = CI.QueryTimeout,
                   .CommandText = CI.ProcName
                 }
          comm.Parameters.AddRange(CI.SQLParameters.ToArray)
          da.SelectCommand = comm
          ' BeginLoadData suspends notifications, index upkeep and constraint checks while Fill
          ' loads rows, and EndLoadData restores them.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          ' Trimming happens only when rows exceed the limit. With MaxRows 500 and 620 rows
          ' returned, the first 500 are kept and IsMaxRows is set, which also changes how later
          ' Get calls match this item.
          If dt.Rows.Count > CI.MaxRows Then
            CI.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CI.MaxRows).CopyToDataTable
          End If

          CI.MasterData = dt

          ' Added before Finalise, so the item is cached as soon as its data is loaded; a throw
          ' earlier in this block skips the Add.
          CacheItemList.Add(CI)

          CI.Finalise(compositeUsername, procResultTicks, Nothing, Nothing, Nothing, False)

        Catch sqlExp As SqlClient.SqlException
          ' SQL errors and other errors go to separate Finalise arguments.
          CI.Finalise(compositeUsername, procResultTicks, Nothing, Nothing, sqlExp, False)
        Catch exp As Exception
          CI.Finalise(compositeUsername, procResultTicks, Nothing, exp, Nothing, False)
        Finally
          ' Runs whether or not the query succeeded, so the connection and the adapter are
          ' released on every path.
          DB.CloseConn()
          DB.Dispose()
          da.Dispose()
        End Try

        ' A failed query returns here and skips the max-rows callback.
        If Not CI.Success Then Return CI

      End If

      ' Raised for both fresh and cached results that were cut at the limit.
      If CI.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(CI)

      Return CI
    Finally
      ' The outer Finally hides the hourglass on every path, including early returns that never
      ' showed it.
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class


Public Class CacheExpiry

  Public Sub New()
  End Sub

End Class


End Namespace

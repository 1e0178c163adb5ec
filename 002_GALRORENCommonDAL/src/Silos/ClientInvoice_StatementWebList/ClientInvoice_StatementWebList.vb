' Runs a stored procedure that lists client invoice statements, caches each result in memory and
' returns a copy filtered for the caller. API.Get first drops expired cache entries. It then
' reuses a cached item whose dates match, or queries the database, trims the result to a
' configured row cap and caches it. Either way, CacheItem.ApplyLinq builds a new item holding the
' caller's client, status and type filters, applied in memory, plus row security for web users.
' Fields supplies the column names that filtering reads.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Linq

Namespace Silos.ClientInvoice_StatementWebList


  ''' <summary>
  ''' Column names of the procedure's result table; ApplyLinq filters on CLIENTID, INVOICESTATUSID
  ''' and INVOICETYPEID.
  ''' </summary>
  Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public FROMDATE As String = "FROMDATE"
    Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
    Public INVOICEREF As String = "INVOICEREF"
    Public INVOICESTATUSID As String = "INVOICESTATUSID"
    Public INVOICESTATUSNAME As String = "INVOICESTATUSNAME"
    Public INVOICETYPEID As String = "INVOICETYPEID"
    Public INVOICETYPENAME As String = "INVOICETYPENAME"
    Public STATEMENTDATE As String = "STATEMENTDATE"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public TODATE As String = "TODATE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
  End Module

  Public Class API

    ''' <summary>
    ''' Credentials are used only when no cached item matches and the database must be queried.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cached results for this API instance; a BlockingCollection lets concurrent calls take and
    ''' add items, and each item is identified by the tick count set when it was fetched.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_StatementWebList"

    ''' <summary>
    ''' True only when exactly one cached item has this id; none or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' On success the caller gets a new filtered item from ApplyLinq, while the cached item keeps
    ''' its full MasterData; on failure the unfiltered item is returned.
    ''' </summary>
    Public Function [Get](Optional ByVal StatementDateFrom As Date? = Nothing, Optional ByVal StatementDateTo As Date? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal InvoiceStatusID As Integer? = Nothing, Optional ByVal InvoiceTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim cacheItem As New CacheItem(StatementDateFrom, StatementDateTo, ClientID, InvoiceStatusID, InvoiceTypeID)
      cacheItem.ProcName = "usp_GetClientInvoice_StatementWebList"
      cacheItem.RootName = "ClientInvoice_StatementWebList"
      cacheItem.RootDisplayName = "ClientInvoice_StatementWebList"
      Dim compositeUsername As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ' Web callers must identify themselves, so without WebUID the item is finalised with its
        ' sixth argument set and returned before any cache or database access.
        If APSV.IsWeb AndAlso WebUID Is Nothing Then
          cacheItem.Finalise(, , , , , True)
          Return cacheItem
        End If

        If WebUID IsNot Nothing Then
          ' Resolves WebUID to a composite user name that every later Finalise receives; a failed
          ' lookup ends the call with that lookup's error message.
          Dim dbUser As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If dbUser.Success = False Then
            cacheItem.Finalise(compositeUsername, , dbUser.ExtendedErrorMessage)
            Return cacheItem
          End If
          ' Takes the user name from the first row of the lookup result.
          compositeUsername = dbUser.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        'remove any expired cache items
        Dim expiryCheckTime As Date = Date.Now
        ' Purges by draining the whole collection and re-adding only unexpired items; an item
        ' expiring exactly at expiryCheckTime counts as expired.
        If CacheItemList.Any(Function(item) item.ExpiryDateTime <= expiryCheckTime) Then
          Dim keepItems As New List(Of CacheItem)
          Dim takenItem As CacheItem = Nothing
          While CacheItemList.TryTake(takenItem)
            If takenItem.ExpiryDateTime > expiryCheckTime Then keepItems.Add(takenItem)
          End While
          For Each keepItem As CacheItem In keepItems
            CacheItemList.Add(keepItem)
          Next
        End If

        'look for an unexpired cache item
        For Each tmpItem As CacheItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
          ' Candidates are visited latest expiry first, so the freshest match wins. A trimmed item
          ' holds only the first MaxRows rows for its own filters, so it is reused only when all
          ' five filters are equal.
          If tmpItem.IsMaxRows Then
            If Not GeneralHelpers.ExactMatch(tmpItem.StatementDateFrom, StatementDateFrom) OrElse Not GeneralHelpers.ExactMatch(tmpItem.StatementDateTo, StatementDateTo) OrElse Not GeneralHelpers.ExactMatch(tmpItem.ClientID, ClientID) OrElse Not GeneralHelpers.ExactMatch(tmpItem.InvoiceStatusID, InvoiceStatusID) OrElse Not GeneralHelpers.ExactMatch(tmpItem.InvoiceTypeID, InvoiceTypeID) Then Continue For
            cacheItem = tmpItem
            Exit For
          ElseIf GeneralHelpers.ExactMatch(tmpItem.StatementDateFrom, StatementDateFrom) AndAlso GeneralHelpers.ExactMatch(tmpItem.StatementDateTo, StatementDateTo) AndAlso (tmpItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(tmpItem.ClientID, ClientID)) AndAlso (tmpItem.InvoiceStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(tmpItem.InvoiceStatusID, InvoiceStatusID)) AndAlso (tmpItem.InvoiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(tmpItem.InvoiceTypeID, InvoiceTypeID)) Then
            ' A full result can serve a narrower request: dates must match, but a cached Nothing
            ' filter covers any requested value because ApplyLinq narrows later. Example: cached
            ' ClientID Nothing with status 3, requested ClientID 7 with status 3, is reused and
            ' filtered to client 7.
            cacheItem = tmpItem
            Exit For
          End If
        Next

        ' A new item has no data until it is filled, so an empty MasterData here means no cached
        ' item matched.
        If cacheItem.MasterData Is Nothing Then

          ' Current ticks become the id that CacheExists looks up.
          cacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, cache lifetime and row cap all come from per-procedure settings.
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_StatementWebList)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_StatementWebList)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_StatementWebList)

          'access the db
          Dim DBConn As New Framework.Connection()
          Dim SQLCommand As SqlCommand
          Dim SQLDataAdapter As New SqlDataAdapter()
          Dim DT As New DataTable
          Dim ProcessStartTicks = Date.Now.Ticks

          'put the params into the cache item
          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            ' The matching hide call is in the outer Finally, so it runs on every return path.
            APSV.ShowDALHourGlass?.Invoke()

            'open the connection
            If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.Username, _appDbCredentials.Password) = False Then
              ' A connection failure is raised as a general exception and handled by the second
              ' Catch below.
              Throw New Exception(DBConn.ConnectionError)
            End If

            'Create the command
            SQLCommand = New SqlCommand With {
              .Connection = DBConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }

            'add the parameters to the command
            SQLCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            'use the command to fill the dataset
            SQLDataAdapter.SelectCommand = SQLCommand

            ' BeginLoadData suspends notifications and constraint checks while the adapter adds
            ' rows.
            DT.BeginLoadData()
            SQLDataAdapter.Fill(DT)
            DT.EndLoadData()

            'if the resultset is greater that MaxRows then trim that table
            Dim resultRows = DT.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, only the first 500 are kept and
            ' IsMaxRows is set, which limits later reuse to identical filters.
            If resultRows > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              DT = DT.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If

            cacheItem.MasterData = DT

            'add the cache item to the list
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(compositeUsername, ProcessStartTicks)

          Catch ex As SqlException
            ' SQL errors go in the fifth argument and other errors in the fourth, keeping the two
            ' kinds apart in the result.
            cacheItem.Finalise(compositeUsername, ProcessStartTicks, , , ex)
          Catch ex As Exception
            cacheItem.Finalise(compositeUsername, ProcessStartTicks, , ex)
          Finally
            ' Runs whether the fill succeeded or threw, so the connection and adapter are released
            ' in both cases.
            If DBConn IsNot Nothing Then
              DBConn.CloseConn()
            End If
            DBConn.Dispose()
            SQLDataAdapter.Dispose()
          End Try

          ' A failed item was never added to the cache and is returned without filtering.
          If Not cacheItem.Success Then
            Return cacheItem
          End If
        End If

        If cacheItem.IsMaxRows Then
          ' The handler is told about trimmed results whether they were just fetched or reused
          ' from the cache.
          APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem.ApplyLinq(ClientID, InvoiceStatusID, InvoiceTypeID, WebUID)
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  ''' <summary>
  ''' Holds the five procedure filters; SQLParameters maps them onto the procedure's parameters by
  ''' name.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StatementDateFrom As Date?
    Public Property StatementDateTo As Date?
    Public Property ClientID As Integer?
    Public Property InvoiceStatusID As Integer?
    Public Property InvoiceTypeID As Integer?

    ''' <summary>
    ''' Built fresh on every read, with each filter value passed to ParameterHelper even when it is
    ''' Nothing.
    ''' </summary>
    ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("StatementDateFrom", SqlDbType.Date, ParameterDirection.Input, StatementDateFrom),
          ParameterHelper.CreateParameter("StatementDateTo", SqlDbType.Date, ParameterDirection.Input, StatementDateTo),
          ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
          ParameterHelper.CreateParameter("InvoiceStatusID", SqlDbType.Int, ParameterDirection.Input, InvoiceStatusID),
          ParameterHelper.CreateParameter("InvoiceTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceTypeID)
      }
      End Get
    End Property

    ''' <summary>
    ''' Returns the same five parameters as SQLParameters in a separate list.
    ''' </summary>
    ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

    Public Sub New()
      'Parameterless constructor
    End Sub

    Public Sub New(ByVal StatementDateFrom As Date?, ByVal StatementDateTo As Date?, ByVal ClientID As Integer?, ByVal InvoiceStatusID As Integer?, ByVal InvoiceTypeID As Integer?)
      Me.StatementDateFrom = StatementDateFrom
      Me.StatementDateTo = StatementDateTo
      Me.ClientID = ClientID
      Me.InvoiceStatusID = InvoiceStatusID
      Me.InvoiceTypeID = InvoiceTypeID
    End Sub

    ''' <summary>
    ''' Dates come from this cached item, while the three id filters come from the caller. A Nothing
    ''' argument means no filter on that column.
    ''' </summary>
    Public Function ApplyLinq(ByVal ClientID? As Integer, ByVal InvoiceStatusID? As Integer, ByVal InvoiceTypeID? As Integer, ByVal WebUID? As Integer) As CacheItem

      Dim resultCacheItem As New CacheItem(StatementDateFrom, StatementDateTo, Me.ClientID, Me.InvoiceStatusID, Me.InvoiceTypeID)

      resultCacheItem.ClientID = ClientID
      resultCacheItem.InvoiceStatusID = InvoiceStatusID
      resultCacheItem.InvoiceTypeID = InvoiceTypeID

      ' Cache metadata is copied so the returned item reports the source item's id, expiry and
      ' trim state.
      resultCacheItem.CacheItemID = CacheItemID
      resultCacheItem.CacheExpiryMins = CacheExpiryMins
      resultCacheItem.ExpiryDateTime = ExpiryDateTime
      resultCacheItem.ProcName = ProcName
      resultCacheItem.RootName = RootName
      resultCacheItem.RootDisplayName = RootDisplayName
      resultCacheItem.IsMaxRows = IsMaxRows

      Dim clientList As New List(Of Integer?)

      ' Web users are limited to the distinct client ids from their row security data.
      If WebUID IsNot Nothing Then
        'this is a web user
        clientList = GALROREN.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data,
                                                                                   GALROREN.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If

      If WebUID IsNot Nothing OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then

        Dim dataRows As IEnumerable(Of DataRow)

        ' A row is kept only if it passes every test, and a test whose filter is Nothing passes;
        ' the web-user test also passes rows whose CLIENTID is null. Example: ClientID 7, status
        ' Nothing and type 2 keep client 7's type-2 rows of any status.
        Try

          'select + where
          dataRows = (From row As DataRow In MasterData
                      Where If(WebUID IsNot Nothing AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice_StatementWebList.Fields.CLIENTID) IsNot Nothing,
                               clientList.Contains(row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice_StatementWebList.Fields.CLIENTID)), True) AndAlso
                        (If(resultCacheItem.ClientID IsNot Nothing, resultCacheItem.ClientID = row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice_StatementWebList.Fields.CLIENTID), True)) AndAlso
                        (If(resultCacheItem.InvoiceStatusID IsNot Nothing, resultCacheItem.InvoiceStatusID = row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice_StatementWebList.Fields.INVOICESTATUSID), True)) AndAlso
                        (If(resultCacheItem.InvoiceTypeID IsNot Nothing, resultCacheItem.InvoiceTypeID = row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice_StatementWebList.Fields.INVOICETYPEID), True))
                      Select row)

        Catch ex As Exception
          ' Wraps any filtering error with the list name and keeps the original error as the inner
          ' exception.
          Throw New Exception($"Linq filtering exception for ClientInvoice_StatementWebList", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so no matching rows produces an empty table
        ' with the same columns instead.
        If dataRows IsNot Nothing AndAlso dataRows.Count > 0 Then
          resultCacheItem.MasterData = dataRows.CopyToDataTable
        Else
          resultCacheItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy gives the caller its own table, so changes to it do not reach the cached
        ' MasterData.
        resultCacheItem.MasterData = MasterData.Copy
      End If

      Return resultCacheItem

    End Function

  End Class

  Public Class CacheExpiry
  End Class

End Namespace

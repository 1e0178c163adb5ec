' Serves report-file rows from an in-memory cache and runs the usp_GetReportFile stored procedure
' only when no live cached result can answer the request. API.Get builds a CacheItem from the
' requested filters, drops expired entries and looks for a reusable entry. If none fits, it runs
' the procedure and stores the capped result. It then hands the chosen entry to
' CacheItem.ApplyLinq, which returns a new item narrowed to the request and to the web user's
' permitted clients. Successful calls get back ApplyLinq's copy, not the shared cached entry.
Imports Microsoft.Data

Namespace Silos.ReportFile

  Public Class API

#Region "Declarations"

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared cache for this API instance; a BlockingCollection lets items be taken out and
    ''' re-added while other threads read it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ReportFile"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached entry has this ID; IDs come from DateTime.Now.Ticks at
        ' query time.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientID As Integer? = Nothing,
                         Optional ReportTypeID As Integer? = Nothing,
                         Optional IsMonth As Boolean = False,
                         Optional IsWeek As Boolean = False,
                         Optional IsActive As Boolean = False,
                         Optional DateFrom As Date? = Nothing,
                         Optional DateTo As Date? = Nothing,
                         Optional ByVal WebUID As Integer? = Nothing) As CacheItem

      ' The request's filters become the cache key and, on a miss, the stored procedure
      ' parameters; DateFrom and DateTo are only ever matched, never filtered afterwards.
      Dim ci As New CacheItem(ClientID, ReportTypeID, IsMonth, IsWeek, IsActive, DateFrom, DateTo)
      ci.ProcName = "usp_GetReportFile"
      ci.RootName = "ReportFile"
      ci.RootDisplayName = "ReportFile"

      'work out security command
      Dim userName As String = Nothing

      'set last datatime
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try 'global 18.4.2018

        ' In a web host a call without a user ID gets no data: the item is finalised at once with
        ' the last Finalise argument True and returned.
        If GALROREN.Common.Helpers.APSV.IsWeb AndAlso
         Not WebUID.HasValue Then
          ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return ci
        End If

        If WebUID.HasValue Then
          Dim ciUser = GALROREN.Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup returns the item with the lookup's error message and no data,
          ' before any cache or database work.
          If Not ciUser.Success Then
            ci.Finalise(userName, Nothing, ciUser.ExtendedErrorMessage, Nothing, Nothing, False)
            Return ci
          End If
          ' The composite user name from the first returned row is passed to every later Finalise
          ' call.
          userName = ciUser.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        'housekeeping
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Each of the Count passes takes one item and puts it back only if its expiry is still
          ' in the future, so expired entries leave the collection.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        'specific and sorted
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' Entries are tried latest expiry first. A capped entry holds only the first MaxRows
          ' rows of its own query, so it can serve only an identical request and every key must
          ' pass ExactMatch.
          If item.IsMaxRows Then
            'ClientID
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              Continue For
            End If
            'ReportTypeID
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ReportTypeID, ReportTypeID) Then
              Continue For
            End If
            'IsMonth
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsMonth, IsMonth) Then
              Continue For
            End If
            'IsWeek
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsWeek, IsWeek) Then
              Continue For
            End If
            'IsActive
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
              Continue For
            End If
            'DateFrom
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then
              Continue For
            End If
            'DateTo
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
              Continue For
            End If
            ' The matched cached entry replaces the new key item and keeps its own MasterData, so
            ' the database query below is skipped.
            ci = item
            Exit For
          Else
            'ClientID
            If item.ClientID.HasValue Then
              ' A full entry fetched with a ClientID or ReportTypeID serves only that same value.
              ' One fetched with Nothing serves any value, because ApplyLinq narrows the rows
              ' later. For example, a cached entry with ClientID Nothing and ReportTypeID 3
              ' answers a request for client 5 and type 3.
              If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                Continue For
              End If
            End If
            'ReportTypeID
            If item.ReportTypeID.HasValue Then
              If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ReportTypeID, ReportTypeID) Then
                Continue For
              End If
            End If
            'IsMonth
            If item.IsMonth Then
              ' A flag that was True in the cached query must also be True in the request; a
              ' cached False covers either request value, because ApplyLinq filters on True flags
              ' only.
              If item.IsMonth <> IsMonth Then
                Continue For
              End If
            End If
            'IsWeek
            If item.IsWeek Then
              If item.IsWeek <> IsWeek Then
                Continue For
              End If
            End If
            'IsActive
            If item.IsActive Then
              If item.IsActive <> IsActive Then
                Continue For
              End If
            End If
            'DateFrom
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then
              ' Dates are part of the stored procedure call and are not filtered in ApplyLinq, so
              ' they must always pass ExactMatch.
              Continue For
            End If
            'DateTo
            If Not GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
              Continue For
            End If
            ci = item
            Exit For
          End If
        Next

        ' Only a matched cached entry carries MasterData here, so Nothing means no reusable entry
        ' was found and the database must be queried.
        If ci.MasterData Is Nothing Then

          'query
          ci.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry minutes and row cap are looked up for this procedure; the Ticks-based
          ' ID was set just before.
          ci.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetReportFile)
          ci.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetReportFile)
          ci.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetReportFile)
          Dim conn As New DAL.Framework.Connection
          Dim dataAdapter As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim startDateTime As Long = DateTime.Now.Ticks
          ' Parameters records one list for the item, while the command below reads SQLParameters
          ' again for a separate list.
          ci.Parameters = ci.SQLParameters
          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            ' A failed open raises the connection's error text, which the general catch turns into
            ' a failed Finalise.
            If Not conn.OpenConn(
              _appDbCredentials.Server,
              _appDbCredentials.Database,
              _appDbCredentials.UserName,
              _appDbCredentials.Password) Then _
            Throw New Exception(conn.ConnectionError)
            Dim command As New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = Data.CommandType.StoredProcedure,
              .CommandTimeout = ci.QueryTimeout,
              .CommandText = ci.ProcName
            }
            command.Parameters.AddRange((ci.SQLParameters.ToArray))
            dataAdapter.SelectCommand = command
            dataTable.BeginLoadData()
            ' BeginLoadData and EndLoadData around Fill suspend notifications, index upkeep and
            ' constraints while the rows load.
            dataAdapter.Fill(dataTable)
            dataTable.EndLoadData()
            'maxrows
            If dataTable.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              ' Rows past MaxRows are dropped and the entry is flagged. For example, 1,500
              ' returned rows with MaxRows 1,000 keep the first 1,000 and set IsMaxRows, so later
              ' lookups need an exact key match.
              dataTable = dataTable.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If
            'add to cache
            ci.MasterData = dataTable
            ' The entry is added before Finalise so later calls can reuse it; the same object is
            ' then finalised and filtered below.
            CacheItemList.Add(ci)
            'success
            ci.Finalise(userName, startDateTime, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            ' SQL errors and other errors go to different Finalise arguments; neither is rethrown,
            ' and the Success check below returns the item unfiltered.
            ci.Finalise(userName, startDateTime, Nothing, Nothing, ex, False)
          Catch ex As Exception
            ci.Finalise(userName, startDateTime, Nothing, ex, Nothing, False)
          Finally
            ' Runs on success and on failure, so the connection and adapter are released either
            ' way.
            conn?.CloseConn()
            conn.Dispose()
            dataAdapter.Dispose()
          End Try

          'return item
          If Not ci.Success Then
            Return ci
          End If

        End If

        'ismaxrows
        If ci.IsMaxRows Then
          ' Lets the host react to a capped result, whether it came from the cache or from a new
          ' query.
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ci)
        End If

        'linq the cache item
        Return ci.ApplyLinq(ClientID, ReportTypeID, IsMonth, IsWeek, IsActive, WebUID)

      Finally
        ' Runs on every exit, including the early web and user-lookup returns, so the busy
        ' indicator shown during a query is always hidden.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Cache entry for one report-file query; its seven key properties name the cached query and,
  ''' after ApplyLinq, describe the narrowed view.
  ''' </summary>
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region "Declarations"

    Public Property ClientID As Integer?
    Public Property ReportTypeID As Integer?
    Public Property IsMonth As Boolean
    Public Property IsWeek As Boolean
    Public Property IsActive As Boolean
    Public Property DateFrom As Date?
    Public Property DateTo As Date?

#End Region

#Region "Parameters"

    ''' <summary>
    ''' The names and SQL types here define the stored procedure call: unset nullable IDs and dates
    ''' pass through as Nothing, and flags go as bit values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("ReportTypeID", SqlDbType.Int, ParameterDirection.Input, ReportTypeID),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("IsMonth", SqlDbType.Bit, ParameterDirection.Input, IsMonth),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("IsWeek", SqlDbType.Bit, ParameterDirection.Input, IsWeek),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                                                         DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo)}
      End Get
    End Property

    ''' <summary>
    ''' A separate list of the same parameters; ApplyLinq checks only that it is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

#End Region

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal ClientID As Integer?,
                   ByVal ReportTypeID As Integer?,
                   ByVal IsMonth As Boolean,
                   ByVal IsWeek As Boolean,
                   ByVal IsActive As Boolean,
                   ByVal DateFrom As Date?,
                   ByVal DateTo As Date?)
      Me.ClientID = ClientID
      Me.ReportTypeID = ReportTypeID
      Me.IsMonth = IsMonth
      Me.IsWeek = IsWeek
      Me.IsActive = IsActive
      Me.DateFrom = DateFrom
      Me.DateTo = DateTo
    End Sub

    Public Shadows Function ApplyLinq(ByVal ClientID As Integer?,
                                      ByVal ReportTypeID As Integer?,
                                      ByVal IsMonth As Boolean,
                                      ByVal IsWeek As Boolean,
                                      ByVal IsActive As Boolean,
                                      ByVal WebUID As Integer?) As CacheItem

      ' The new item is built from this entry's key and then given the requested IDs and flags.
      ' The dates stay those of the cached query, which matched them exactly.
      Dim cacheItem As New CacheItem(Me.ClientID, Me.ReportTypeID, Me.IsMonth, Me.IsWeek, Me.IsActive, DateFrom, DateTo)
      cacheItem.ClientID = ClientID
      cacheItem.ReportTypeID = ReportTypeID
      cacheItem.IsMonth = IsMonth
      cacheItem.IsWeek = IsWeek
      cacheItem.IsActive = IsActive

      'key properties
      cacheItem.CacheItemID = CacheItemID
      cacheItem.CacheExpiryMins = CacheExpiryMins
      cacheItem.ExpiryDateTime = ExpiryDateTime
      cacheItem.ProcName = ProcName
      cacheItem.RootName = RootName
      cacheItem.RootDisplayName = RootDisplayName
      cacheItem.IsMaxRows = IsMaxRows

      'get AssignedClients
      Dim assignedClients As New List(Of Integer?)
      If WebUID.HasValue Then
        ' For a web user, the distinct CLIENTID values of their row-security data become the
        ' allowed clients; with no WebUID the list stays empty and is not consulted.
        assignedClients = GALROREN.Common.Helpers.GeneralHelpers.DistinctValues(Of Integer?)(GALROREN.Common.Helpers.APSV.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, DAL.Silos.RowSecurity.Fields.CLIENTID)
      End If

      'filter
      If WebUID.HasValue OrElse (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
        Dim results As IEnumerable(Of DataRow)
        Try
          ' A row passes when it is allowed for the user (no WebUID, no client on the row, or an
          ' assigned client), matches any requested ClientID and ReportTypeID, and has each
          ' requested True flag set. False flags and dates do not filter. For example, ClientID 5
          ' with IsActive True keeps only the active rows of client 5.
          results =
            (From row In MasterData
            Where (Not WebUID.HasValue _
                   OrElse Not row.Field(Of Integer?)(Fields.CLIENTID).HasValue _
                   OrElse assignedClients.Contains(row.Field(Of Integer?)(Fields.CLIENTID))) _
              AndAlso (Not cacheItem.ClientID.HasValue _
                       OrElse row.Field(Of Integer?)(Fields.CLIENTID) = cacheItem.ClientID) _
              AndAlso (Not cacheItem.ReportTypeID.HasValue _
                       OrElse row.Field(Of Integer?)(Fields.REPORTTYPEID) = cacheItem.ReportTypeID) _
              AndAlso (Not cacheItem.IsMonth _
                       OrElse Not cacheItem.IsMonth OrElse row.Field(Of Boolean)(Fields.ISMONTH)) _
              AndAlso (Not cacheItem.IsWeek _
                       OrElse Not cacheItem.IsWeek OrElse row.Field(Of Boolean)(Fields.ISWEEK)) _
              AndAlso (Not cacheItem.IsActive _
                       OrElse Not cacheItem.IsActive OrElse row.Field(Of Boolean)(Fields.ISACTIVE))
            Select row).ToList()
        Catch ex As Exception
          ' Any error while reading the columns, such as a missing or mistyped field, is wrapped
          ' with the silo name and rethrown to Get's caller.
          Throw New Exception("Linq filtering exception for ReportFile", ex)
        End Try
        'copy
        If results IsNot Nothing AndAlso results.Count > 0 Then
          cacheItem.MasterData = results.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so an empty result yields a table with
          ' the same columns and no rows.
          cacheItem.MasterData = MasterData.Clone
        End If
      Else
        'copy
        cacheItem.MasterData = MasterData.Copy
      End If

      ' Every branch above gives the new item its own table, so the cached entry's MasterData is
      ' never handed out.
      Return cacheItem
    End Function

  End Class

  ''' <summary>
  ''' Column names that the filters read with row.Field; row.Field needs them to match the columns
  ''' usp_GetReportFile returns.
  ''' </summary>
  Public Module Fields

    Public CLIENTID As String = "CLIENTID"
    Public FILEREFID As String = "FILEREFID"
    Public REPORTFILEID As String = "REPORTFILEID"
    Public REPORTTYPEID As String = "REPORTTYPEID"
    Public REPORTTYPENAME As String = "REPORTTYPENAME"
    Public ISMONTH As String = "ISMONTH"
    Public ISWEEK As String = "ISWEEK"
    Public ISACTIVE As String = "ISACTIVE"
    Public REPORTSTATUSNAME As String = "REPORTSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public HASFILEREF As String = "HASFILEREF"
    Public LASTUPDATEDDATETIME As String = "LASTUPDATEDDATETIME"
    Public ISNOTACTIVE As String = "ISNOTACTIVE"
    Public DATERANGETEXT As String = "DATERANGETEXT"
    Public FILEREFFULLNAME As String = "FILEREFFULLNAME"

  End Module

End Namespace

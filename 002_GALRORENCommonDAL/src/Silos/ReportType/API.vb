' Serves ReportType rows through a per-instance cache in front of the usp_GetReportType stored
' procedure. Get resolves an optional web user ID to a composite username and purges expired
' entries from CacheItemList. It then reuses the cached entry with the latest expiry, or opens a
' Connection with the constructor's credentials, fills a DataTable, trims it to MaxRows and adds
' the result to the cache. Connection and database errors are passed to Finalise on the returned
' item rather than thrown. The APSV hourglass and max-row callbacks are invoked only when a
' handler is set.
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos.ReportType
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.ReportType
Public Class API

#Region "Properties"

  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Entries live for the lifetime of this instance. Built without a backing collection,
  ''' BlockingCollection uses a ConcurrentQueue, so TryTake removes the oldest entry and Add
  ''' appends; the purge loop in Get relies on this to visit each entry once.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ReportType"

#End Region

#Region "Constructor"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' As the default property it is read with index syntax, as in api(id). It is True only when
  ''' exactly one cached entry has that ID; IDs are the Date.Now.Ticks value taken when an entry is
  ''' fetched.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' WebUID is used only to look up the composite username passed to Finalise; it does not change
  ''' which rows are returned.
  ''' </summary>
  Public Function [Get](Optional ByVal WebUID As Integer? = Nothing) As CacheItem

    Dim item As New CacheItem
    item.ProcName = "usp_GetReportType"
    item.RootName = "ReportType"
    item.RootDisplayName = "ReportType"
    Dim CompositeUsername As String = Nothing

    APSV.LastActivityDateTime = Date.Now()

    Try

      ' In a web context, a call without WebUID returns straight away with a finalised item,
      ' touching neither the cache nor the database.
      If APSV.IsWeb AndAlso
         Not WebUID.HasValue Then
        item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return item
      End If

      'Get composite username if required
      If WebUID.HasValue Then
        Dim user = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

        If Not user.Success Then
          'Failed trying to obtain composite username via WebUID
          item.Finalise(CompositeUsername, Nothing, user.ExtendedErrorMessage)
          Return item
        End If

        ' Reads the first row, so a successful lookup must return at least one row; an empty table
        ' throws here, outside the inner Try, and the exception reaches the caller.
        CompositeUsername = user.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
      End If

      'Remove expired cache
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredItem As CacheItem = Nothing
        ' Each pass takes one entry and puts it back only if it has not expired. Example: with
        ' entries A (expired), B and C, three passes leave B and C in their original order. The
        ' loop bound is read once, before the first pass.
        If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
      Next

      'Try getting item from cache
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(p) p.ExpiryDateTime) 'where multiple items exist with both expired and non-expired versions we want to return the non-expired version
        ' After the purge, this picks the entry with the latest expiry and returns that same
        ' cached instance, not a copy. Because its MasterData is set, the database block below is
        ' skipped.
        item = cachedItem
        Exit For
      Next

      'Get from db if not cached or not latest version
      If item.MasterData Is Nothing Then

        'initialise item
        item.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry minutes and row limit are looked up per procedure from the data layer
        ' before each fetch.
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetReportType)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetReportType)
        item.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetReportType)

        'connection
        Dim conn As GALROREN.Common.DAL.Framework.Connection = New GALROREN.Common.DAL.Framework.Connection
        Dim cmd As SQLCommand
        Dim da As SQLDataAdapter = New SQLDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dStart As Long = Date.Now.Ticks

        ' SQLParameters builds a new list on each read, so Parameters and the command get separate
        ' lists. For ReportType both lists are empty, so the procedure is called without
        ' parameters.
        item.Parameters = item.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          'open connection
          If Not conn.OpenConn(_appDbCredentials.Server,
                              _appDbCredentials.Database,
                              _appDbCredentials.UserName,
                              _appDbCredentials.Password) Then
            ' Turning a failed open into an exception lets the general catch finalise the item
            ' with the connection error.
            Throw New Exception(conn.ConnectionError)
          End If

          'command
          cmd = New SQLCommand With {.Connection = conn.Conn,
                                  .CommandType = CommandType.StoredProcedure,
                                  .CommandTimeout = item.QueryTimeout,
                                  .CommandText = item.ProcName}
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          da.SelectCommand = cmd

          'execute
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          'manage max rows
          If dt.Rows.Count > item.MaxRows Then
            ' Example: with MaxRows 500 and 620 rows, the first 500 rows are kept and IsMaxRows is
            ' set. With MaxRows 0 and any rows, Take yields nothing and CopyToDataTable throws,
            ' and the general catch reports that error.
            item.IsMaxRows = True
            dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
          End If

          'output
          item.MasterData = dt

          'update cache
          CacheItemList.Add(item)

          ' Reached only after the fill succeeded and the item was added to the cache. A failure
          ' earlier skips the Add, so a failed fetch is not reused from the cache.
          item.Finalise(CompositeUsername, dStart)

        Catch ex As SqlException
          ' SqlException derives from Exception, so it must be caught first; each exception type
          ' goes to its own Finalise argument.
          item.Finalise(CompositeUsername, dStart, , , ex)

        Catch ex As Exception
          item.Finalise(CompositeUsername, dStart, , ex)

        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          da.Dispose()
        End Try

        ' A failed fetch returns here, so max-row handling is skipped for it.
        If Not item.Success Then
          Return item
        End If

      End If

      If item.IsMaxRows Then
        ' Also runs on cache hits, because IsMaxRows is stored on the cached item.
        APSV.HandleDALIsMaxRows?.Invoke(item)
      End If

      Return item

    Finally
      ' Runs on every exit, including the early returns and any exception from the user lookup.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class
End Namespace

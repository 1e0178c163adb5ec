' Serves the rows of the usp_GetConveyorLane_List stored procedure through an in-memory cache that
' each API instance holds. Get checks the web caller and purges expired entries. It then reuses
' the newest cached entry that can answer the request, or else runs the procedure with the stored
' credentials, trims the result to the configured row limit and caches it. Every successful
' answer, cached or fresh, goes through CacheItem.ApplyLinq, so callers get a new filtered item
' rather than the cached one.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient


Namespace Silos.ConveyorLane_List

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Each entry holds the unfiltered result of one query. Entries leave the list only through the
  ''' expiry sweep in Get.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName() As String = "ConveyorLane_List"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one entry carries the id; zero matches and duplicate ids both give
      ' False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property


  ''' <summary>
  ''' IsError defaults to False, which asks for all rows. WebUID identifies the caller and is
  ''' required when the application runs as a web host.
  ''' </summary>
  Public Function [Get](Optional ByVal IsError As Boolean = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim CacheItemLocal = New CacheItem(IsError)
    CacheItemLocal.ProcName = "usp_GetConveyorLane_List"
    CacheItemLocal.RootName = "ConveyorLane_List"
    CacheItemLocal.RootDisplayName = "ConveyorLane_List"
    Dim UserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now

    Try
      ' A web call without a user id is finalised with its last flag set and returned without
      ' data, before any cache or database work.
      If APSV.IsWeb AndAlso Not WebUID.HasValue Then
        CacheItemLocal.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return CacheItemLocal
      ElseIf WebUID.HasValue Then
        Dim userCacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not userCacheItem.Success Then
          CacheItemLocal.Finalise(UserName, errorMessage:=userCacheItem.ExtendedErrorMessage)
          Return CacheItemLocal
        Else
          ' The first row's COMPOSITEUSERNAME becomes the user name passed to every later Finalise
          ' call.
          UserName = userCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      '***********************
      ' Remove expired caches
      '***********************
      For i As Integer = 1 To CacheItemList.Count
        ' The count is read once, and the queue behind a default BlockingCollection takes from the
        ' front and adds to the back. So each entry is examined once: expired entries are dropped
        ' and the rest are re-queued.
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
      Next

      '************************
      ' Standard caching logic
      '************************
      For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

        ' A truncated entry lacks the rows past the limit, so it can only serve a request whose
        ' IsError passes GeneralHelpers.ExactMatch against it.
        If item.IsMaxRows Then
          'For a max rowed cache we just return the IsError match becuase the IsMaxRowed cache
          'will already have applied LINQ filters for Paramterised PrimaryKeys and ParameterisedAttributes
          'If you return from here make sure that you have run item.ApplyLinq() before this line, if applicable
          If Not GeneralHelpers.ExactMatch(item.IsError, IsError) Then
            Continue For
          Else
            CacheItemLocal = item
            Exit For
          End If
        Else
          ' An untruncated entry cached with IsError False holds every row, so it serves both
          ' False and True requests, and ApplyLinq narrows it later. One cached with True serves
          ' only True.
          If item.IsError AndAlso Not item.IsError = IsError Then
            Continue For
          Else
            CacheItemLocal = item
            Exit For
          End If
        End If

      Next

      ' Only an item without data reaches the database; a reused cache entry already holds
      ' MasterData.
      If CacheItemLocal.MasterData Is Nothing Then
        ' Ticks are 100-nanosecond units, so two misses in the same tick get the same id, and
        ' CacheExists then returns False for it.
        CacheItemLocal.CacheItemID = DateTime.Now.Ticks
        CacheItemLocal.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetConveyorLane_List)
        CacheItemLocal.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetConveyorLane_List)
        CacheItemLocal.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetConveyorLane_List)

        Dim DB = New GALROREN.Common.DAL.Framework.Connection()
        Dim SQLCmd As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter = New SqlDataAdapter()
        Dim SQLDataTable As DataTable = New DataTable()
        Dim StartTicks As Long = DateTime.Now.Ticks

        ' Each read of SQLParameters builds new SqlParameter objects, and the command below takes
        ' its own set because one SqlParameter cannot belong to two parameter collections.
        CacheItemLocal.Parameters = CacheItemLocal.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not DB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                 _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(DB.ConnectionError)
          Else

            SQLCmd = New SqlCommand() With {
            .Connection = DB.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = CacheItemLocal.QueryTimeout,
            .CommandText = CacheItemLocal.ProcName
            }

            SQLCmd.Parameters.AddRange(CacheItemLocal.SQLParameters.ToArray())

            SQLAdaptor.SelectCommand = SQLCmd
            ' Load mode suspends notifications and index upkeep while Fill adds the rows.
            SQLDataTable.BeginLoadData()
            SQLAdaptor.Fill(SQLDataTable)
            SQLDataTable.EndLoadData()


            Dim RowCount As Integer = SQLDataTable.Rows.Count

            ' Example: with MaxRows 500 and 520 rows returned, the entry is marked IsMaxRows and
            ' keeps the first 500.
            If RowCount > CacheItemLocal.MaxRows Then
              CacheItemLocal.IsMaxRows = True
              SQLDataTable = SQLDataTable.AsEnumerable.Take(CacheItemLocal.MaxRows).CopyToDataTable
            End If

            CacheItemLocal.MasterData = SQLDataTable
            ' Only a completed fill reaches this line, so a failed query leaves no cache entry.
            CacheItemList.Add(CacheItemLocal)

            ' Finalise and return
            CacheItemLocal.Finalise(UserName, StartTicks)
          End If

        Catch sqlex As SqlException
          CacheItemLocal.Finalise(UserName, StartTicks, sqlException:=sqlex)
        Catch ex As Exception
          CacheItemLocal.Finalise(UserName, StartTicks, Nothing, ex)
        Finally
          DB?.CloseConn()
          DB.Dispose()
          SQLAdaptor.Dispose()
        End Try

        ' A failed query returns the unfiltered item carrying Finalise's error details, skipping
        ' the max-rows handler and ApplyLinq.
        If Not CacheItemLocal.Success Then Return CacheItemLocal

      End If

      ' Return if IsMaxrows
      If CacheItemLocal.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItemLocal)

      Return CacheItemLocal.ApplyLinq(IsError)
    Finally
      ' Also runs on the early web and user-lookup returns, where the show callback was never
      ' invoked.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
End Class
End Namespace

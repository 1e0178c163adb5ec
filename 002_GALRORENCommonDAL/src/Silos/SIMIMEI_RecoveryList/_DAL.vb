' Loads the SIMIMEI recovery list through a stored procedure and caches each result in memory,
' keyed by its four filter values. API.Get first drops expired entries. It then looks for a live
' entry with the same filters, and only when none matches does it query the database, trim the
' rows to the configured limit and add the new CacheItem to the shared list. CacheItem holds the
' filters and turns them into SQL parameters. Fields names the returned columns.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SIMIMEI_RecoveryList

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance. Entries are taken out and re-added while it is
    ''' being enumerated elsewhere, which is why a BlockingCollection is used.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item has this ID. The ID is the tick count at the moment
    ''' that item's fetch began.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "SIMIMEI_RecoveryList"
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Each argument left as Nothing is still sent as that parameter's value and is also part of
    ''' the cache key, so Get() and Get("x") are cached separately.
    ''' </summary>
    Public Function [Get](Optional DBSearchText As String = Nothing, Optional RecoveryFromDate As Date? = Nothing, Optional RecoveryToDate As Date? = Nothing, Optional ConsignmentClientID As Integer? = Nothing) As CacheItem
      Dim result As New CacheItem(DBSearchText, RecoveryFromDate, RecoveryToDate, ConsignmentClientID)
      result.ProcName = "usp_GetSIMIMEI_RecoveryList"
      result.RootName = "SIMIMEI_RecoveryList"
      result.RootDisplayName = "SIMIMEI_RecoveryList"
      Dim errorMessage As String = Nothing

      ' Set before the cache check, so cache hits also count as activity.
      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' The upper bound is read once, so each entry present at the start is taken exactly once.
        ' An entry whose ExpiryDateTime is now or earlier is not put back, and that is how expired
        ' results leave the cache.
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso DateTime.Compare(expiredItem.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expiredItem)
        Next

        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' Entries are tried newest expiry first. A truncated entry must match all four filters
          ' through GeneralHelpers.ExactMatch. A complete entry compares DBSearchText with the
          ' plain VB string operator and the other three filters with ExactMatch.
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(cachedItem.RecoveryFromDate, RecoveryFromDate) AndAlso GeneralHelpers.ExactMatch(cachedItem.RecoveryToDate, RecoveryToDate) AndAlso GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
              result = cachedItem
              Exit For
            End If
          ElseIf cachedItem.DBSearchText = DBSearchText AndAlso GeneralHelpers.ExactMatch(cachedItem.RecoveryFromDate, RecoveryFromDate) AndAlso GeneralHelpers.ExactMatch(cachedItem.RecoveryToDate, RecoveryToDate) AndAlso GeneralHelpers.ExactMatch(cachedItem.ConsignmentClientID, ConsignmentClientID) Then
            result = cachedItem
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached entry matched, because the item built at
        ' the top holds no data.
        If result.MasterData Is Nothing Then
          ' This start tick becomes the ID that CacheExists looks up.
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSIMIMEI_RecoveryList)
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSIMIMEI_RecoveryList)
          result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSIMIMEI_RecoveryList)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim table As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          ' SQLParameters rebuilds its list on every read, so the list stored here and the one
          ' attached to the command come from separate CreateParameter calls.
          result.Parameters = result.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()

            ' MaxRows is nullable, so when it is Nothing the comparison gives Nothing and no
            ' trimming happens. Example: with MaxRows 500 and 750 rows returned, the first 500
            ' rows are kept and IsMaxRows is set, which later fires HandleDALIsMaxRows.
            If table.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
            End If

            result.MasterData = table
            ' The item enters the cache before Finalise runs, so it can be found by the next Get.
            CacheItemList.Add(result)

            result.Finalise(errorMessage, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            result.Finalise(errorMessage, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(errorMessage, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed fetch returns here and skips the max-rows handler. The outer Finally still
          ' hides the hourglass.
          If Not result.Success Then
            Return result
          End If
        End If

        If result.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        Return result
      Finally
        ' Runs on cache hits too, although ShowDALHourGlass is only invoked on the database path.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Props and Fields"
    Public Property DBSearchText As String
    Public Property RecoveryFromDate As Date?
    Public Property RecoveryToDate As Date?
    Public Property ConsignmentClientID As Integer?
    ''' <summary>
    ''' Names and SQL types must match the procedure's parameters. The getter calls CreateParameter
    ''' afresh on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
        DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
        DAL.Helpers.ParameterHelper.CreateParameter("RecoveryFromDate", SqlDbType.Date, ParameterDirection.Input, RecoveryFromDate),
        DAL.Helpers.ParameterHelper.CreateParameter("RecoveryToDate", SqlDbType.Date, ParameterDirection.Input, RecoveryToDate),
        DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
        }
      End Get
    End Property
    ''' <summary>
    ''' Starts as a copy of the SQL parameter list, so adding to it leaves SQLParameters unchanged.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim _List As New List(Of SqlParameter)
        _List.AddRange(SQLParameters)

        Return _List
      End Get
    End Property
#End Region


#Region "Constructors"
    Sub New()
      MyBase.New

    End Sub
    ''' <summary>
    ''' These four values feed both the procedure parameters and the cache comparison in API.Get.
    ''' </summary>
    Sub New(DBSearchText As String, RecoveryFromDate As Date?, RecoveryToDate As Date?, ConsignmentClientID As Integer?)
      MyBase.New
      'To allow the Cache system to execute a cache item, a new instance must be returned with the init params of the parent item populated.

      Me.DBSearchText = DBSearchText
      Me.RecoveryFromDate = RecoveryFromDate
      Me.RecoveryToDate = RecoveryToDate
      Me.ConsignmentClientID = ConsignmentClientID
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Column names in MasterData rows, used to read fields by name.
  ''' </summary>
  Public Module Fields
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
    Public RECOVERYDATE As String = "RECOVERYDATE"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SIMIMEINO As String = "SIMIMEINO"
  End Module


End Namespace

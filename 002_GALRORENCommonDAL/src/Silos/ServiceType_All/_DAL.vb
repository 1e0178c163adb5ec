' Loads the full service type list through a parameterless stored procedure and caches it in
' memory. API.Get drops expired entries and returns the remaining entry with the latest expiry if
' there is one. Otherwise it loads the table, trims it to the configured row limit and adds it to
' the cache. CacheItem supplies an empty parameter list, and Fields names the returned columns.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ServiceType_All

  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID, which is the tick count taken when
    ''' its fetch began.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "ServiceType_All"
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Takes no filters, so any live cached entry answers the call.
    ''' </summary>
    Public Function [Get]() As CacheItem
      Dim result As New CacheItem
      result.ProcName = "usp_GetServiceType_All"
      result.RootName = "ServiceType_All"
      result.RootDisplayName = "ServiceType_All"
      Dim errorMessage As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now

      Try
        ' Each entry present at the start is taken once and re-added only if its ExpiryDateTime is
        ' still in the future.
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso DateTime.Compare(expiredItem.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(expiredItem)
        Next

        ' Only the first entry in descending order is used, so the entry that expires last is
        ' returned.
        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          result = cachedItem
          Exit For
        Next

        ' Still Nothing only if the cache was empty after the purge.
        If result.MasterData Is Nothing Then
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceType_All)
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceType_All)
          result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceType_All)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim table As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          ' Stores an empty list, since the procedure takes no parameters.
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

            ' When MaxRows is Nothing, the comparison is Nothing and the table stays whole.
            ' Otherwise rows past the limit are dropped and IsMaxRows is set.
            If table.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
            End If

            result.MasterData = table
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

          ' On failure the item is returned with its error state, and the max-rows handler is
          ' skipped.
          If Not result.Success Then
            Return result
          End If
        End If

        ' A truncated cached entry fires the handler on every hit, not only on the fetch that
        ' loaded it.
        If result.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        Return result
      Finally
        ' Runs for cache hits and database fetches alike.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Props and Fields"
    ''' <summary>
    ''' Returns a new empty list on each read, so AddRange adds no parameters to the command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter)

      End Get
    End Property
    ''' <summary>
    ''' Always empty here, because SQLParameters is empty.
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
#End Region

  End Class

  ''' <summary>
  ''' Column names in MasterData rows.
  ''' </summary>
  Public Module Fields
    Public SERVICETYPEFULLNAME As String = "SERVICETYPEFULLNAME"
    Public SERVICETYPEID As String = "SERVICETYPEID"
    Public SERVICETYPENAME As String = "SERVICETYPENAME"

  End Module

End Namespace

' Serves the stock cage list for a stocktake, either from an in-memory cache or from a stored
' procedure. Each Get call first drops expired items, then searches the rest newest-first for one
' whose parameters cover the request. On a miss it runs the procedure with both parameters, caps
' the rows at the configured maximum, caches the item and finalises it. A successful call returns
' a new item from ApplyLinq, which filters the rows by location name without regard to case.
' Because of that filter, an item fetched without a name can answer later requests for any single
' name in the same stocktake.
Imports System.Collections.Concurrent

Namespace Silos.StocktakeStockLocation_StockCageList

  Public Class API
    ' NOTE: Automatically creates the ability to query results for a previously called cache item based on the passed parameters
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Holds every item this API instance has fetched successfully. Get both reads it and rotates
    ''' it while removing expired items.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item has the id; no match and duplicate matches both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Each instance starts with an empty cache, and the stored credentials are used on every
    ''' database open.
    ''' </summary>
    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "StocktakeStockLocation_StockCageList"
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
      Optional StockLocationName As String = Nothing,
      Optional StocktakeID As Integer? = Nothing) As CacheItem

      ' This new item has no MasterData, and it keeps none unless a cached item replaces it. That
      ' absence is the cache-miss test further down.
      Dim query As New CacheItem(StockLocationName, StocktakeID)
      query.ProcName = "usp_GetStocktakeStockLocation_StockCageList"
      query.RootName = "StocktakeStockLocation_StockCageList"
      query.RootDisplayName = "StocktakeStockLocation_StockCageList"

      Dim MyAudit As String = Nothing

      ' Common code for keeping track of the last call, used for auto page refresh
      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now
      Try
        ' HACK: Reduce the cache footprint by removing any cache items that are past their expiration date
        ' NOTE: In reality, we would not do it this way, as there would be a background agent that monitors and flushes the cache periodically rather than here
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim expired As CacheItem = Nothing
          If Me.CacheItemList.TryTake(expired) AndAlso expired.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(expired)
        Next

        ' NOTE: If called while there is mulitple cache items, use the newest one which matches the required ID field
        For Each item As CacheItem In (From cacheItem As CacheItem In CacheItemList Order By cacheItem.ExpiryDateTime Descending)
          ' NOTE: If a cache item has IsMaxrows, we need to check other field values for a match
          If item.IsMaxRows Then
            If (GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) AndAlso
                    GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID)) Then
              query = item
              Exit For
            End If
          Else
            If (item.StockLocationName Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName)) Then
              If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeID, StocktakeID) Then
                query = item
                Exit For
              End If
            End If
          End If
        Next

        ' No cached item covered the request, so the data is fetched from the database.
        If query.MasterData Is Nothing Then
          ' Creation time in ticks is used as the cache ID that CacheExists looks up.
          query.CacheItemID = Date.Now.Ticks
          query.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockCageList)
          query.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockCageList)
          query.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeStockLocation_StockCageList)
          Dim conn As New GALROREN.Common.DAL.Framework.Connection
          Dim adpt As New Microsoft.Data.SqlClient.SqlDataAdapter
          Dim masterData As New DataTable
          Dim start As Long = Date.Now.Ticks

          ' The item keeps its own parameter list. The command below reads SQLParameters again and
          ' gets separate objects, so neither collection steals the other's parameters.
          query.Parameters = query.SQLParameters
          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            ' A failed open throws into the general Catch, so the connection error reaches
            ' Finalise instead of leaving this method.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            Dim cmd As New Microsoft.Data.SqlClient.SqlCommand With {
                      .Connection = conn.Conn,
                      .CommandType = CommandType.StoredProcedure,
                      .CommandTimeout = query.QueryTimeout,
                      .CommandText = query.ProcName
                      }
            cmd.Parameters.AddRange(query.SQLParameters.ToArray)
            adpt.SelectCommand = cmd
            masterData.BeginLoadData()
            adpt.Fill(masterData)
            masterData.EndLoadData()

            ' Example: with MaxRows 500 and 620 returned rows, only the first 500 are kept and
            ' IsMaxRows is set. The cache lookup then requires exact parameter matches for this
            ' item.
            If masterData.Rows.Count > query.MaxRows Then
              query.IsMaxRows = True
              masterData = (From row As DataRow In masterData.AsEnumerable Take query.MaxRows.Value).CopyToDataTable
            End If
            query.MasterData = masterData
            ' Only items whose fill succeeds are added to the cache; a failing query is finalised
            ' but never cached.
            Me.CacheItemList.Add(query)
            query.Finalise(MyAudit, start, Nothing, Nothing, Nothing, False)
          Catch dbEx As Microsoft.Data.SqlClient.SqlException
            ' Finalise takes SQL errors and all other errors in different argument positions.
            query.Finalise(MyAudit, start, Nothing, Nothing, dbEx, False)
          Catch ex As Exception
            query.Finalise(MyAudit, start, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adpt.Dispose()
          End Try
          ' On failure the item goes back as it is, without ApplyLinq, so the caller sees whatever
          ' Finalise recorded.
          If Not query.Success Then Return query
        End If

        ' Runs on cache hits as well, so the handler is told every time capped data is served.
        If query.IsMaxRows Then
          ' Handle is max rows 
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(query)
        End If

        ' Only the name is reapplied, because a hit needed the same StocktakeID and a miss queried
        ' with it.
        Return query.ApplyLinq(StockLocationName)
      Finally
        ' Runs on every exit, including the early return and exceptions, although the hourglass is
        ' shown only on a database fetch.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Cache entry for one stock cage list request, keyed by location name and stocktake ID.
  ''' </summary>
  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property StockLocationName As String
    Public Property StocktakeID As Integer?


    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName),
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Always holds two entries, so ApplyLinq always takes its filtering branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
      StockLocationName As String,
      StocktakeID As Integer?)
      Me.StockLocationName = StockLocationName
      Me.StocktakeID = StocktakeID
    End Sub

    ''' <summary>
    ''' Example: with cached names "a1", "B2" and a DBNull name, a request for "A1" keeps only the
    ''' "a1" row. A DBNull name reads as an empty string, so it matches only an empty requested
    ''' name, and Nothing keeps every row.
    ''' </summary>
    Public Function ApplyLinq(
      StockLocationName As String) As CacheItem

      ' NOTE: Cache item applies linq to create a new cache object with the passed parameters included
      Dim cache As New CacheItem(Me.StockLocationName, Me.StocktakeID)
      cache.StockLocationName = StockLocationName
      cache.CacheItemID = Me.CacheItemID
      cache.CacheExpiryMins = Me.CacheExpiryMins
      cache.ExpiryDateTime = Me.ExpiryDateTime
      cache.ProcName = Me.ProcName
      cache.RootName = Me.RootName
      cache.RootDisplayName = Me.RootDisplayName
      cache.IsMaxRows = Me.IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim linqRows As IEnumerable(Of DataRow)
        Try
          linqRows = (From row As DataRow In Me.MasterData
          Where (If(cache.StockLocationName IsNot Nothing,
          If(cache.StockLocationName IsNot Nothing, If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper() = cache.StockLocationName.ToUpper, False),
          True))
          Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for StocktakeStockLocation_StockCageList", ex)
        End Try
        ' Zero matches still produce a table with the same columns, so the caller never receives a
        ' Nothing MasterData.
        If linqRows IsNot Nothing AndAlso linqRows.Count > 0 Then
          cache.MasterData = linqRows.CopyToDataTable
        Else
          cache.MasterData = MasterData.Clone
        End If
      Else
        cache.MasterData = MasterData.Copy()
      End If
      Return cache
    End Function

  End Class

  ''' <summary>
  ''' Column names of the stock cage result; only STOCKLOCATIONNAME is read in this file.
  ''' </summary>
  Public Module Fields
    Public COMPLETEDBYUSERINITIALS As String = "COMPLETEDBYUSERINITIALS"
    Public COMPLETEDDATETIME As String = "COMPLETEDDATETIME"
    Public EXPECTEDCOUNT As String = "EXPECTEDCOUNT"
    Public ISNOTCOMPLETE As String = "ISNOTCOMPLETE"
    Public MISSINGCOUNT As String = "MISSINGCOUNT"
    Public ORIGINALCOUNT As String = "ORIGINALCOUNT"
    Public PENDINGCOUNT As String = "PENDINGCOUNT"
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public STOCKTAKESTATUSNAME As String = "STOCKTAKESTATUSNAME"
    Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public UNEXPECTEDCOUNT As String = "UNEXPECTEDCOUNT"
    Public TEMPSTOCKCAGESTOCKLOCATIONID As String = "TEMPSTOCKCAGESTOCKLOCATIONID"
    Public TEMPSTOCKCAGESTOCKLOCATIONNAME As String = "TEMPSTOCKCAGESTOCKLOCATIONNAME"
    Public LOCATIONNAME As String = "LOCATIONNAME"
    Public PARENTSTOCKLOCATIONFULLNAME As String = "PARENTSTOCKLOCATIONFULLNAME"
    Public FOUNDINASSETAUDITCOUNT As String = "FOUNDINASSETAUDITCOUNT"
    Public STOCKLOCATIONID As String = "STOCKLOCATIONID"
  End Module

End Namespace

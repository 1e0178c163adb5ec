' Serves the dispatch pallet stock-location list through an in-memory cache kept per API instance.
' Get first drops expired entries, then looks for a cached result that can answer the request.
' Only when none fits does it run the stored procedure with the constructor's credentials, cap the
' rows and cache the result. Callers get a filtered copy from CacheItem.ApplyLinq, unless the
' query fails.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.StockLocation_DispatchPalletIsCompleteOrClosedList
  Public Class API

#Region " Variables "
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Constructors "

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Shared by all Get calls on this instance; BlockingCollection lets concurrent callers TryTake
    ''' and Add without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_DispatchPalletIsCompleteOrClosedList"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID, so an ID held twice reports False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Methods "

    Public Function [Get](Optional ByVal DispatchOrderID As Nullable(Of Integer) = Nothing, Optional ByVal DispatchPalletStockLocationName As String = Nothing, Optional ByVal LocationID As Nullable(Of Integer) = Nothing, Optional ByVal StockLocationStockLocationID As Nullable(Of Integer) = Nothing) As CacheItem
      Dim ciFoundCache As CacheItem
      Dim ciCache As New CacheItem(DispatchOrderID, DispatchPalletStockLocationName, LocationID, StockLocationStockLocationID)
      ciCache.ProcName = "usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList" 'NB. you can control the proc by passing in a new procname here from the business tier
      ciCache.RootName = "StockLocation_DispatchPalletIsCompleteOrClosedList"
      ciCache.RootDisplayName = "StockLocation_DispatchPalletIsCompleteOrClosedList"
      Dim Message As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        'Remove expired cache items.
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' The loop runs Count times, counted at its start; each pass removes one item and
          ' re-adds it only if not yet expired, so expired items are dropped.
          If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
        Next

        'lets get the latest cache item that matches the criteria.
        For Each found As CacheItem In (From item As CacheItem In Me.CacheItemList Order By item.ExpiryDateTime Descending)
          ' Scanned newest-expiry first. A capped item holds only part of its rows, so it is
          ' reused only when all four criteria repeat exactly; an uncapped item is reused when
          ' each stored criterion is Nothing or matches, e.g. one cached with all criteria Nothing
          ' serves DispatchOrderID 5, and ApplyLinq narrows its rows.
          If found.IsMaxRows Then
            'If cache item has maxed rows, use it only if reuest matches
            If GeneralHelpers.ExactMatch(found.DispatchOrderID, DispatchOrderID) AndAlso GeneralHelpers.ExactMatch(found.DispatchPalletStockLocationName, DispatchPalletStockLocationName) AndAlso GeneralHelpers.ExactMatch(found.LocationID, LocationID) AndAlso GeneralHelpers.ExactMatch(found.StockLocationStockLocationID, StockLocationStockLocationID) Then
              ciCache = found
              Exit For
            End If
          Else
            'If the cache item is has all rows, use it
            If (found.DispatchOrderID Is Nothing OrElse GeneralHelpers.ExactMatch(found.DispatchOrderID, DispatchOrderID)) AndAlso (found.DispatchPalletStockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(found.DispatchPalletStockLocationName, DispatchPalletStockLocationName)) AndAlso (found.LocationID Is Nothing OrElse GeneralHelpers.ExactMatch(found.LocationID, LocationID)) AndAlso (found.StockLocationStockLocationID Is Nothing OrElse GeneralHelpers.ExactMatch(found.StockLocationStockLocationID, StockLocationStockLocationID)) Then
              ciCache = found
              Exit For
            End If
          End If
        Next

        ' Still the new request item with no data, so no cached item fits and the procedure must
        ' run.
        If ciCache.MasterData Is Nothing Then

          'Set a Unique Number for this Cache Item
          ciCache.CacheItemID = Date.Now.Ticks
          ciCache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList)
          ciCache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList)
          ciCache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_DispatchPalletIsCompleteOrClosedList)

          'No cache found so create one!
          Dim conAPI As New Connection
          Dim cmdAPI As SqlCommand
          Dim daAPI As New SqlDataAdapter
          Dim dt As New DataTable
          Dim callUID As Long = Date.Now.Ticks
          ' SQLParameters builds new SqlParameter objects on each read, so the list kept in
          ' Parameters is separate from the one attached to the command.
          ciCache.Parameters = ciCache.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()
            'Open connection to the database
            If conAPI.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

              'Create the SqlCommand object
              cmdAPI = New SqlCommand With {
                .Connection = conAPI.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = ciCache.QueryTimeout,
                .CommandText = ciCache.ProcName
              }

              'Add the parameters to the SqlCommand object here:
              cmdAPI.Parameters.AddRange(ciCache.SQLParameters().ToArray)

              'add the command to the adapter
              daAPI.SelectCommand = cmdAPI

              'Execute the command and fill the datatable
              dt.BeginLoadData()
              daAPI.Fill(dt)
              dt.EndLoadData()

              ' Cap the result: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only
              ' the first 500 rows are kept.
              If dt.Rows.Count > ciCache.MaxRows Then
                ciCache.IsMaxRows = True

                dt = dt.AsEnumerable.Take(ciCache.MaxRows).CopyToDataTable
              End If
              ciCache.MasterData = dt
              Me.CacheItemList.Add(ciCache)
              ciCache.Finalise(Message, callUID)
            Else
              ' Caught by the general handler below, so a failed connection is finalised like any
              ' other exception.
              Throw New Exception(conAPI.ConnectionError)
            End If

          Catch exSQL As SqlException
            'Possible error writing to database!
            ciCache.Finalise(Message, callUID, Nothing, Nothing, exSQL, Nothing)
          Catch ex As Exception
            ciCache.Finalise(Message, callUID, Nothing, ex)
          Finally
            If conAPI IsNot Nothing Then
              conAPI.CloseConn()
            End If
            conAPI.Dispose()
            daAPI.Dispose()
          End Try

          ' On failure the request item is returned without ApplyLinq filtering; the caller must
          ' check Success.
          If ciCache.Success = False Then
            Return ciCache
          End If

        End If

        If ciCache.IsMaxRows Then
          ' Raised for capped data whether it came from the cache or a fresh query.
          APSV.HandleDALIsMaxRows?.Invoke(ciCache)
        End If
        ' ApplyLinq copies rows into a new item, so callers do not receive the cached table
        ' itself.
        Return ciCache.ApplyLinq(DispatchOrderID, DispatchPalletStockLocationName, LocationID, StockLocationStockLocationID)

      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class
End Namespace

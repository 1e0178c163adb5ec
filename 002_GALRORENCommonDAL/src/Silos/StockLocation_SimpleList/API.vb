' Serves stock location simple-list requests through a per-instance cache of earlier
' stored-procedure results. Get first resolves the web user's composite name when a WebUID is
' given. It then drops expired cache entries and looks for a cached result broad enough to answer
' the request. On a miss it runs usp_GetStockLocation_SimpleList with the credentials held by the
' instance, caps the rows and caches the result. Each answer that gets past the early returns is
' narrowed to the requested filters by CacheItem.ApplyLinq.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.StockLocation_SimpleList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Shared Cache "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_SimpleList"
    ''' <summary>
    ''' True only when exactly one cached entry carries this ID; zero or several matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' IsActive defaults to False, which in both cache matching and ApplyLinq means no filter on
  ''' active state rather than inactive rows only.
  ''' </summary>
  Public Function [Get](Optional ByVal StockLocationID As Integer? = Nothing,
       Optional ByVal IsActive As Boolean = Nothing,
       Optional ByVal StockLocationName As String = Nothing,
       Optional ByVal WebUID As Integer? = Nothing
       ) As CacheItem

      Dim _Cacheitem As New CacheItem(StockLocationID, IsActive, StockLocationName)

        _CacheItem.ProcName = "usp_GetStockLocation_SimpleList"
        _CacheItem.RootName = "StockLocation_SimpleList"
        _CacheItem.RootDisplayName = "StockLocation_SimpleList"

        Dim strDBUser_CompositeUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' In web mode, a request without a WebUID is finalised with the last Finalise flag
            ' set. It is returned without touching the cache or the database.
            If (APSV.IsWeb) AndAlso WebUID Is Nothing Then
                _CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _cacheitem
            End If

            ' The composite user name from the first security row is passed to every later
            ' Finalise call. A failed lookup returns the request item carrying the lookup's
            ' extended error message.
            If (WebUID IsNot Nothing) Then
                Dim dbUserSecurityCacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUserSecurityCacheItem.Success Then
                    _CacheItem.Finalise(strDBUser_CompositeUserName, Nothing, dbUserSecurityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _cacheitem
                End If
                strDBUser_CompositeUserName = dbUserSecurityCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

          ' Takes each entry once, counted at loop start, and adds back only those not yet
          ' expired, so expired ones drop out. With the default queue ordering of
          ' BlockingCollection, each kept entry cycles to the back once.
          For i As Integer = 1 To CacheItemList.Count
            Dim expiredItem As CacheItem = Nothing
            If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
          Next

          ' Newest expiry first. A truncated max-rows entry is reused only when all three filters
          ' match exactly, since it may lack rows. A full entry is reused when each of its filters
          ' is unset or equal. For example, a cached (Nothing, False, Nothing) result answers a
          ' request for (5, True, "A"), and ApplyLinq narrows it later.
          For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
            If cachedItem.IsMaxRows Then
              If GeneralHelpers.ExactMatch(cachedItem.StockLocationID, StockLocationID) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(cachedItem.StockLocationName, StockLocationName) Then
                _Cacheitem = cachedItem
                Exit For
              End If
            ElseIf (cachedItem.StockLocationID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.StockLocationID, StockLocationID)) Then
              If (cachedItem.IsActive = False OrElse cachedItem.IsActive = IsActive) Then
                If (cachedItem.StockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.StockLocationName, StockLocationName)) Then
                  _Cacheitem = cachedItem
                  Exit For
                End If
              End If
            End If
          Next

          ' MasterData is still Nothing only when no cache entry was chosen, so the fresh request
          ' item is filled from the database.
          If (_Cacheitem.MasterData Is Nothing) Then

            ' The current tick count becomes the cache ID that CacheExists looks up.
            _Cacheitem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, cache lifetime and row cap all come from per-procedure settings on the data
            ' layer.
            _Cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_SimpleList)
            _Cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_SimpleList)
            _Cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_SimpleList)

            Dim TmpConn As New Connection
            Dim TmpCmd As SqlCommand
            Dim TmpSDA As New SqlDataAdapter
            Dim TmpDataTable As New DataTable
            Dim callStartTicks As Long = DateTime.Now.Ticks

            _Cacheitem.Parameters = _Cacheitem.SQLParameters

            Try

              APSV.ShowDALHourGlass?.Invoke()

              ' A failed open is raised as a general exception, so the Catch below finalises the
              ' item with the connection error.
              If Not TmpConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(TmpConn.ConnectionError)
              End If

              TmpCmd = New SqlCommand With {
                .Connection = TmpConn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = _Cacheitem.QueryTimeout,
                .CommandText = _Cacheitem.ProcName
              }
              TmpCmd.Parameters.AddRange(_Cacheitem.SQLParameters.ToArray())
              TmpSDA.SelectCommand = TmpCmd

                TmpDataTable.BeginLoadData()
                TmpSDA.Fill(TmpDataTable)
                TmpDataTable.EndLoadData()

                Dim _extendedRecordCount As Integer = TmpDataTable.Rows.Count

                ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
                ' IsMaxRows is set, which later limits reuse to exact matches. If MaxRows is
                ' Nothing, the comparison yields Nothing and no cap applies.
                If (_extendedRecordCount > _CacheItem.MaxRows) Then
                  _Cacheitem.IsMaxRows = True
                  TmpDataTable = (From row In TmpDataTable Take _CacheItem.MaxRows.Value).CopyToDataTable
                End If

                _Cacheitem.MasterData = TmpDataTable

                ' Only a successful fill reaches this Add, so failed queries are not put in the
                ' cache.
                CacheItemList.Add(_Cacheitem)

                _Cacheitem.Finalise(strDBUser_CompositeUserName, callStartTicks, Nothing, Nothing, Nothing, False)

            Catch SQL_Exception As SqlException
                ' SQL errors and other errors are passed in separate Finalise arguments.
                _Cacheitem.Finalise(strDBUser_CompositeUserName, callStartTicks, Nothing, Nothing, SQL_Exception, False)
            Catch ex As Exception
                _Cacheitem.Finalise(strDBUser_CompositeUserName, callStartTicks, Nothing, ex, Nothing, False)
            Finally
              ' Closes and disposes the connection and adapter on every path, including failures.
              If (TmpConn IsNot Nothing) Then TmpConn.CloseConn()
                TmpConn.Dispose()
                TmpSDA.Dispose()
            End Try

          If _Cacheitem.Success = False Then
            Return _cacheitem
          End If

        End If

        ' The max-rows handler runs for cache hits as well as for fresh queries.
        If _CacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(_CacheItem)
        End If

          ' ApplyLinq returns a new item with its own DataTable, so the cached entry's table is
          ' not handed to the caller.
          Return _CacheItem.ApplyLinq(StockLocationID, IsActive, StockLocationName)

        Finally
          ' Runs on every exit from Get, including the early returns taken before the hourglass
          ' was shown.
          APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

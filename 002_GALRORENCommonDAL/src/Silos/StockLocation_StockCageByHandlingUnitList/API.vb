' Serves stock cage by handling unit requests through a per-instance cache of earlier results from
' usp_GetStockLocation_StockCageByHandlingUnitList. Get drops expired entries and reuses an entry
' only when its handling unit ID matches exactly. Otherwise it queries the database with the
' instance's credentials, caps the rows and caches the result. No user lookup happens, so the
' composite user name passed to Finalise is always Nothing. A cache hit is returned as the stored
' item itself, not as a filtered copy.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Namespace Silos.StockLocation_StockCageByHandlingUnitList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Shared Cache "

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockLocation_StockCageByHandlingUnitList"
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

  Public Function [Get](Optional ByVal HandlingUnitStockLocationID As Integer? = Nothing
       ) As CacheItem

      Dim _Cacheitem As New CacheItem(HandlingUnitStockLocationID)

        _CacheItem.ProcName = "usp_GetStockLocation_StockCageByHandlingUnitList"
        _CacheItem.RootName = "StockLocation_StockCageByHandlingUnitList"
        _CacheItem.RootDisplayName = "StockLocation_StockCageByHandlingUnitList"

        Dim strDBUser_CompositeUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

          ' Takes each entry once, counted at loop start, and adds back only unexpired ones, so
          ' expired entries drop out of the cache.
          For i As Integer = 1 To CacheItemList.Count
            Dim expiredItem As CacheItem = Nothing
            If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
          Next

          ' Both branches apply the same exact ID test, so truncated and full entries are reused
          ' alike; the entry with the newest expiry wins.
          For Each cachedItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
            If cachedItem.IsMaxRows Then
              If GeneralHelpers.ExactMatch(cachedItem.HandlingUnitStockLocationID, HandlingUnitStockLocationID) Then
                _Cacheitem = cachedItem
                Exit For
              End If
            ElseIf GeneralHelpers.ExactMatch(cachedItem.HandlingUnitStockLocationID, HandlingUnitStockLocationID) Then
              _Cacheitem = cachedItem
              Exit For
            End If
          Next

          ' MasterData is still Nothing only on a cache miss, so the fresh request item is filled
          ' from the database using per-procedure settings.
          If (_Cacheitem.MasterData Is Nothing) Then

            _Cacheitem.CacheItemID = DateTime.Now.Ticks
            _Cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageByHandlingUnitList)
            _Cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageByHandlingUnitList)
            _Cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockLocation_StockCageByHandlingUnitList)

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

                ' Example: with MaxRows 100 and 130 rows returned, the first 100 rows are kept and
                ' IsMaxRows is set. A MaxRows of Nothing makes the comparison Nothing, so no cap
                ' applies.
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

        If _CacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(_CacheItem)
        End If

        ' Returns the cached or newly filled item itself, so callers receive the same DataTable
        ' object that the cache holds.
        Return _cacheitem

        Finally
          ' Runs on every exit from Get, including the early failure return.
          APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace

' Serves AssetStorage_ReportList stored procedure results through a per-instance cache of
' CacheItem objects. Get first sweeps expired items out of CacheItemList, then searches the rest
' from newest expiry to oldest for one that can answer the request. Only when none is found does
' it open a connection, fill a DataTable, cap it at MaxRows and add the new item to the list.
' Either way the item is narrowed by ApplyLinq before being returned, and the APSV hour-glass
' callbacks bracket the work.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetStorage_ReportList

  Public Class API

#Region "Fields - Private"

    ''' <summary>
    ''' Supplies the server, database and login used each time Get has to open a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Fields - Internal"

    ''' <summary>
    ''' Read and changed by Get's sweep, search and add steps and read by the indexer;
    ''' BlockingCollection's default store is a first-in, first-out queue, which the expiry sweep
    ''' relies on.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "AssetStorage_ReportList"

#End Region

#Region "Indexers"

    Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' Count = 1 means two cached items sharing one id make this return False, not True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods - Public - Get"

    Public Function [Get](Optional FromDate As Date? = Nothing,
                          Optional ToDate As Date? = Nothing,
                          Optional AssetModelID As Integer? = Nothing,
                          Optional AssetTypeID As Integer? = Nothing,
                          Optional ConsignmentClientID As Integer? = Nothing) As CacheItem

      ' Starts as an uncached item carrying the request's parameters and is replaced if the search
      ' finds a cached match.
      Dim ret As New CacheItem(FromDate,
                               ToDate,
                               AssetModelID,
                               AssetTypeID,
                               ConsignmentClientID) With {.ProcName = "usp_GetAssetStorage_ReportList",
                                                          .RootName = "AssetStorage_ReportList",
                                                          .RootDisplayName = "AssetStorage_ReportList"}
      Dim lastActivityName As String = Nothing 'Can be added here to show what's actually happening in the HeartBeat for the user's benefit.

      APSV.LastActivityDateTime = Date.Now

      Try 'Hour Glass

        'Clear down any expired items..

        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Takes Count items one at a time and re-adds only unexpired ones at the back, so each
          ' item is checked once; e.g. 3 items with one past its ExpiryDateTime leave 2.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        'Find Master Cache item..

        For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          ' A max-rows item holds a truncated set, so it can only answer the identical request.
          If item.IsMaxRows Then
            'GetWhere can return more or less data than was previously returned.
            'If we have an IsMaxRows item, we MUST have a MasterData add where the All the parameters are EXACTLY the same.
            If Not item.FromDate.ExactMatch(FromDate) OrElse
               Not item.ToDate.ExactMatch(ToDate) OrElse
               Not item.AssetModelID.ExactMatch(AssetModelID) OrElse
               Not item.AssetTypeID.ExactMatch(AssetTypeID) OrElse
               Not item.ConsignmentClientID.ExactMatch(ConsignmentClientID) Then
              Continue For
            End If
            ret = item
            Exit For
          Else
            'Get the first IsMaxRows=False MasterData that matches the where clause of the parameters used, in descending ExpiryDateTime order.
            'ie from newest to oldest.
            If item.FromDate.ExactMatch(FromDate) AndAlso
               item.ToDate.ExactMatch(ToDate) AndAlso
               (Not item.AssetModelID.HasValue OrElse item.AssetModelID.ExactMatch(AssetModelID)) AndAlso
               (Not item.AssetTypeID.HasValue OrElse item.AssetTypeID.ExactMatch(AssetTypeID)) AndAlso
               item.ConsignmentClientID.ExactMatch(ConsignmentClientID) Then
              ' A full item cached with no AssetModelID or AssetTypeID holds every model or type,
              ' so it can serve a narrower request, e.g. a cached item with no model answers
              ' AssetModelID 7 once ApplyLinq filters it; dates and client must still match.
              ret = item
              Exit For
            End If
          End If
        Next

        ' Reached when no cached item matched, so the database is queried.
        If ret.MasterData Is Nothing Then

          ' This tick count becomes the id that the indexer looks up.
          ret.CacheItemID = Date.Now.Ticks
          ret.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetStorage_ReportList)
          ret.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetStorage_ReportList)
          ret.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetStorage_ReportList)

          Dim cnn As New DAL.Framework.Connection
          Dim dad As New SqlDataAdapter
          Dim dtb As New DataTable

          Dim LocalDALCallID As Long = Date.Now.Ticks

          ret.Parameters = ret.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not cnn.OpenConn(Me._appDbCredentials.Server,
                                Me._appDbCredentials.Database,
                                Me._appDbCredentials.UserName,
                                Me._appDbCredentials.Password) Then
              Throw New Exception(cnn.ConnectionError)
            End If

            Dim sqlCmd As New SqlCommand With {
                    .Connection = cnn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = ret.QueryTimeout,
                    .CommandText = ret.ProcName
                  }

            sqlCmd.Parameters.AddRange(ret.SQLParameters.ToArray)
            dad.SelectCommand = sqlCmd

            dtb.BeginLoadData()
            dad.Fill(dtb)
            dtb.EndLoadData()

            ' E.g. MaxRows 1000 and 1500 rows returned: the first 1000 are kept and the item is
            ' flagged, which limits later reuse to identical requests.
            If dtb.Rows.Count > ret.MaxRows Then
              ret.IsMaxRows = True
              dtb = dtb.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
            End If

            ret.MasterData = dtb

            ' Added only after a successful fill, so an exception skips this and nothing is
            ' cached.
            Me.CacheItemList.Add(ret)

            ret.Finalise(lastActivityName, LocalDALCallID)

          Catch sqlEx As SqlException
            ret.Finalise(lastActivityName, LocalDALCallID, , , sqlEx)

          Catch ex As Exception
            ret.Finalise(lastActivityName, LocalDALCallID, , ex)

          Finally
            cnn?.CloseConn()
            cnn.Dispose()
            dad.Dispose()

          End Try

          ' A failed item is returned without ApplyLinq or the max-rows callback.
          If Not ret.Success Then
            Return ret
          End If

        End If

        If ret.IsMaxRows Then
          'The only time we should display the max-rows message is when the data is actually obtained,
          'NOT when doing a cache read.
          APSV.HandleDALIsMaxRows?.Invoke(ret)
        End If

        ' Cached and new items alike are narrowed to the requested model and type here.
        Return ret.ApplyLinq(AssetModelID,
                             AssetTypeID)

      Finally 'Hour Glass
        ' Runs on every exit, including the early return of a failed item.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

#End Region

  End Class

End Namespace

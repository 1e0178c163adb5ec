' Returns the client price review status lookup. It serves the lookup from an in-memory cache when
' an unexpired entry exists, and otherwise runs the parameterless stored procedure. Get first
' purges expired entries and reuses the newest one left. On a miss it fills a DataTable, caps it
' at the configured row limit and caches it. Errors are recorded on the returned CacheItem through
' Finalise, and the hourglass callbacks wrap the work.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientPriceReviewStatus
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPriceReviewStatus"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Exactly one match is required, so duplicates report False.
        Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get]() As CacheItem
      Dim ci As New CacheItem With {.ProcName = "usp_GetClientPriceReviewStatus", .RootName = "ClientPriceReviewStatus", .RootDisplayName = "ClientPriceReviewStatus"}
      Dim info As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now

      Try

        ' Count is fixed when the loop starts, so each existing item is taken once and put back
        ' only if it has not expired; expired items drop out.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        ' The item with the latest expiry wins. For example, with entries expiring in 5 and 20
        ' minutes, the 20-minute entry is used.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
          ci = item
          Exit For
        Next

        ' Nothing here means no cached entry survived, so ci is still the fresh item built above
        ' and must be loaded.
        If ci.MasterData Is Nothing Then
          ' The current ticks become the ID that CacheExists looks up.
          ci.CacheItemID = Date.Now.Ticks
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPriceReviewStatus)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPriceReviewStatus)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPriceReviewStatus)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable

          Dim startTicks As Long = Date.Now.Ticks

          ci.Parameters = ci.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke


            Dim success As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            If Not success Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            Dim rowCount As Integer = dt.Rows.Count
            ' If MaxRows is Nothing, the comparison yields Nothing, which If treats as False, so
            ' no cap applies. With 120 rows and MaxRows 100, the first 100 rows are kept and
            ' IsMaxRows is set.
            If rowCount > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
            End If

            ci.MasterData = dt
            ' The entry is added to the cache as soon as the data is loaded, before Finalise runs.
            CacheItemList.Add(ci)

            ci.Finalise(info, startTicks)
          Catch sqlex As SqlException
            ci.Finalise(info, startTicks, Nothing, Nothing, sqlex)
          Catch ex As Exception
            ci.Finalise(info, startTicks, Nothing, ex)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            conn.Dispose
            da.Dispose()
          End Try

          ' A failed load returns here and skips the max-rows handler.
          If ci.Success = False Then
            Return ci
          End If

        End If

        ' This also fires for a cached item that was capped when it was first loaded.
        If ci.IsMaxRows = True Then
          APSV.HandleDALIsMaxRows?.Invoke(ci)
        End If

        Return ci

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try


    End Function

  End Class
End Namespace

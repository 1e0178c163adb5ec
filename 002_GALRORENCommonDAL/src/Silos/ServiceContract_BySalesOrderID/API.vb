' Serves service-contract rows filtered by asset type, sales order and asset model, and reuses
' cached results where it can. Get first removes expired entries from CacheItemList, then looks
' for a matching cached entry. On a miss it runs the stored procedure, caps the rows at MaxRows
' and adds the result to the cache. Either way the result passes through ApplyLinq, which filters
' by asset type and returns a separate copy, so callers never get the cached table itself. The
' hide-hourglass callback runs on every exit from Get.
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ServiceContract_BySalesOrderID
Public Class API
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ServiceContract_BySalesOrderID"

  ''' <summary>
  ''' True only when exactly one cached entry has this ID, so either no match or a duplicate ID
  ''' gives False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property

  Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional ByVal AssetTypeID As System.Nullable(Of Integer) = Nothing, Optional ByVal SalesOrderID As System.Nullable(Of Integer) = Nothing, Optional ByVal AssetModelID As System.Nullable(Of Integer) = Nothing) As CacheItem
    ' Carries the request keys and stays the result unless a cached match replaces it; the
    ' MasterData Is Nothing test below is how a miss is detected.
    Dim cacheResult As New CacheItem(AssetTypeID, SalesOrderID, AssetModelID)
    cacheResult.ProcName = "usp_GetServiceContract_BySalesOrderID"
    cacheResult.RootName = "ServiceContract_BySalesOrderID"
    cacheResult.RootDisplayName = "ServiceContract_BySalesOrderID"
    Dim CacheItem500 As String = Nothing
    Const isOnline As Boolean = True

    APSV.LastActivityDateTime = DateTime.Now
    Try

      'First, remove any expired items from the cache.
      '------------------------------------------------------
      For i As Integer = 1 To CacheItemList.Count
        Dim expiredCachedItem As CacheItem = Nothing
        If CacheItemList.TryTake(expiredCachedItem) AndAlso expiredCachedItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredCachedItem)
      Next

      'Now search for a Cached Item that matches this request
      '------------------------------------------------------
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A capped entry lacks the rows beyond MaxRows, so filtering it later could miss data; it
        ' is reused only when all three keys match exactly.
        If cachedItem.IsMaxRows Then
          If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
            cacheResult = cachedItem
            Exit For
          End If
        ElseIf (Not cachedItem.AssetTypeID.HasValue OrElse GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID)) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) AndAlso GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
          cacheResult = cachedItem
          Exit For
        End If
      Next

      'if no cacheResult is found then query the Database
      '--------------------------------------------------
      If cacheResult.MasterData Is Nothing Then
        ' The current tick count becomes the entry's ID, which CacheExists looks up.
        cacheResult.CacheItemID = DateTime.Now.Ticks
        cacheResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceContract_BySalesOrderID)
        cacheResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceContract_BySalesOrderID)
        cacheResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceContract_BySalesOrderID)
        Dim oDBConnection As New DAL.Framework.Connection
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand
        Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim traceID As Long = DateTime.Now.Ticks
        cacheResult.Parameters = cacheResult.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke

          If (Not oDBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            Throw New Exception(oDBConnection.ConnectionError)
          End If

          cmd = New Microsoft.Data.SqlClient.SqlCommand
          With cmd
            .Connection = oDBConnection.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = cacheResult.QueryTimeout
            .CommandText = cacheResult.ProcName
            .Parameters.AddRange(cacheResult.SQLParameters.ToArray)
          End With

          da.SelectCommand = cmd

          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first
          ' 500 rows are kept.
          If dt.Rows.Count > cacheResult.MaxRows Then
            cacheResult.IsMaxRows = True
            dt = dt.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable
          End If
          cacheResult.MasterData = dt
          ' The entry is cached only after a successful fill; an exception skips this line, so
          ' failed queries are not cached.
          CacheItemList.Add(cacheResult)
          cacheResult.Finalise(CacheItem500, traceID, Nothing, Nothing, Nothing, Not isOnline)

        Catch ex As SqlClient.SqlException
          ' SQL errors and other errors go to different Finalise arguments.
          cacheResult.Finalise(CacheItem500, traceID, Nothing, Nothing, ex, Not isOnline)

        Catch ex As Exception
          cacheResult.Finalise(CacheItem500, traceID, Nothing, ex, Nothing, Not isOnline)

        Finally
          If oDBConnection IsNot Nothing Then
            oDBConnection.CloseConn()
          End If

          oDBConnection.Dispose()
          da.Dispose()

        End Try

        ' A failed query returns the entry unfiltered and skips the max-rows callback.
        If Not cacheResult.Success Then
          Return cacheResult
        End If

      End If

      ' Runs for cache hits and fresh queries alike whenever the entry was capped.
      If cacheResult.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(cacheResult)
      End If

      'if this proc has Linq parameters
      'ApplyLinq will further filter the results returned above
      '--------------------------------------------------------
      Return cacheResult.ApplyLinq(AssetTypeID)

    Finally
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function

End Class
End Namespace

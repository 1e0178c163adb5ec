Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DestructionCertificate_AssetList

  ''' <summary>
  ''' Reads the assets on a destruction certificate through a stored procedure and caches each
  ''' result per certificate ID until it expires.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DestructionCertificate_AssetList"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached entry has this ID, so both a missing ID and a
        ' duplicated ID give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional DestructionCertificateID As Integer? = Nothing) As CacheItem
      'Create a cacheitem object with all those parameters set
      Dim sheetGetData As New CacheItem(DestructionCertificateID)
      sheetGetData.ProcName = "usp_GetDestructionCertificate_AssetList"

      sheetGetData.RootName = "DestructionCertificate_AssetList"
      sheetGetData.RootDisplayName = "DestructionCertificate_AssetList"

      Dim Err As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try
        'remove any expired cache first
        For i As Integer = 1 To CacheItemList.Count
          ' Expired entries are removed before the lookup, so a table past its expiry is never
          ' returned.
          Dim expiredItem As CacheItem = Nothing
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        'loop thru each cacheItem and push any match found to the top of the list in our collection
        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            'special case for maxRows Load
            If GeneralHelpers.ExactMatch(cachedItem.DestructionCertificateID, DestructionCertificateID) Then
              ' A hit already holds MasterData, so the database load below is skipped.
              sheetGetData = cachedItem
              Exit For
            End If
          Else
            'standard case for non-maxRows Load: see if parameters are a match, if so, this is the data they want
            If GeneralHelpers.ExactMatch(cachedItem.DestructionCertificateID, DestructionCertificateID) Then
              sheetGetData = cachedItem
              Exit For
            End If
          End If
        Next

        'if the object is not in the collection..
        'if the object in the collection is expired..
        'create the data and re-add the object to the collection
        If sheetGetData.MasterData Is Nothing Then
          ' The load time in ticks becomes the ID that CacheExists checks.
          sheetGetData.CacheItemID = Date.Now.Ticks
          ' The timeout, expiry and row limit all come from the data layer settings under the same
          ' key, 19102.
          sheetGetData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionCertificate_AssetList)
          sheetGetData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionCertificate_AssetList)
          sheetGetData.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionCertificate_AssetList)

          'make first connection to db - fill master table data
          Dim dbconn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim StartAt As Long = Date.Now.Ticks

          sheetGetData.Parameters = sheetGetData.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()

            'open connection
            Dim openResult As Boolean = dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            If openResult = False Then Throw New Exception(dbconn.ConnectionError)

            'define command
            cmd = New SqlCommand With {
                            .Connection = dbconn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = sheetGetData.QueryTimeout,
                            .CommandText = sheetGetData.ProcName}
            ' SQLParameters builds new parameter objects on each read, so the command does not
            ' share instances with the copy kept in Parameters.
            cmd.Parameters.AddRange(sheetGetData.SQLParameters.ToArray)

            'execute command
            da.SelectCommand = cmd
            ' Notifications, index upkeep and constraint checks are suspended while Fill loads the
            ' rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            'Check if we have hit the max
            Dim actualRowCount As Integer = dt.Rows.Count
            ' A row limit with no value makes this comparison unknown, so nothing is trimmed. With
            ' MaxRows 500 and 501 rows, the first 500 are kept.
            If actualRowCount > sheetGetData.MaxRows Then
              'flag the cacheItem as MaxRows - this will ensure we load every time - we cannot cache in this way
              sheetGetData.IsMaxRows = True
              'reduce the datatable to the max rows requested
              dt = dt.AsEnumerable.Take(sheetGetData.MaxRows.Value).CopyToDataTable
            End If

            'populate the object
            sheetGetData.MasterData = dt

            'add or update our cacheItem in the List
            CacheItemList.Add(sheetGetData)

            'log usage and performance
            sheetGetData.Finalise(Err, StartAt)

          Catch ex3 As SqlException
            ' Failures are recorded on the item by Finalise instead of being thrown, and the item
            ' is never added to the cache.
            sheetGetData.Finalise(Err, StartAt, , , ex3)
          Catch ex2 As Exception
            sheetGetData.Finalise(Err, StartAt, , ex2)
          Finally
            If Not dbconn Is Nothing Then
              dbconn.CloseConn()
            End If
            dbconn.Dispose()
            da.Dispose()
          End Try

          ' A failed load returns before the max-rows event, so the caller must check Success.
          If Not sheetGetData.Success Then Return sheetGetData
        End If

        'if request was max rows and table was trimmed - fire the event
        If sheetGetData.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(sheetGetData)

        Return sheetGetData

      Finally
        ' The hourglass is hidden on every path, including cache hits that never showed it.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function


  End Class

End Namespace

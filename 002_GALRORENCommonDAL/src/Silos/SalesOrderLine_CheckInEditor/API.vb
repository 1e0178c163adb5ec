Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_CheckInEditor

  ''' <summary>
  ''' Caches one result set per SalesOrderLineID in this instance. An entry is reused until its
  ''' ExpiryDateTime passes.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_CheckInEditor"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Returns True only when exactly one entry has this id. No match, or two entries with the
        ' same id, gives False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional SalesOrderLineID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.CacheItem

      '***************************************************************************************************************
      'Description: Returns SalesOrderLine_CheckInEditor data and Unique MasterData DataTable. No related cache expiry needed as record will not be amended
      'Parameters : -
      'Notes      : -
      '***************************************************************************************************************

      Dim cache As New GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.CacheItem(SalesOrderLineID)
      cache.ProcName = "usp_GetSalesOrderLine_CheckInEditor"
      cache.RootName = "SalesOrderLine_CheckInEditor"
      cache.RootDisplayName = "SalesOrderLine_CheckInEditor" 'Temporary to prevent null pointers as splash product does not have it, Other products have populated value from galroren_tables.xml

      Dim userName As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try

        ' A web caller with no WebUID gets a finalised empty item, and the database is never
        ' queried.
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then 'Null CacheItem sent to web application because its a new unmodified record grid and does not yet exist on web cache
          cache.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cache
        End If

        'Get Composite Username
        If WebUID.HasValue Then
          'Web application sends User 'webuid' so that correct RestrictedUserCacheExpiry can be collected
          'Windows application sends User 'compositeusername' so that correct RestrictedUserCacheExpiry can be collected
          'webuid - the uid from [User] table in the serveradmin database - i.e. dbuser_dalsecurity.get(webuid).
          'compositeusername - the username from the [User] table joined to [Company].[Name] in the serveradmin database - i.e. dbuser_dalsecurity.get(composite username)

          Dim cacheSecurity = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' If the security lookup fails, the method returns before touching the cache or the
          ' database, and userName stays Nothing.
          If Not cacheSecurity.Success Then
            cache.Finalise(userName, Nothing, cacheSecurity.ExtendedErrorMessage)
            Return cache
          Else
            ' Only the first row of the security lookup is read.
            userName = cacheSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          End If
        End If

        'Clean expired cache
        For i As Integer = 1 To CacheItemList.Count
          Dim item As GALROREN.Common.DAL.Silos.SalesOrderLine_CheckInEditor.CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        'Search cache for existing data
        'Sorts Items by Newest First. Useful if multiple cache items exist for MaxRows setting.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          If item.IsMaxRows Then 'Handle MaxRows
            If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
              cache = item 'SalesOrderLineID check not necessary if CacheExpiry has logic to expire the maxrows cache
              Exit For
            Else
              Continue For
            End If
          End If

          If GeneralHelpers.ExactMatch(item.SalesOrderLineID, SalesOrderLineID) Then
            cache = item
            Exit For
          End If
        Next

        'Call procedure if no existing data found
        If cache.MasterData Is Nothing Then

          ' One tick is 100 ns, so ids follow load time.
          cache.CacheItemID = DateTime.Now.Ticks
          ' The same key, 19249, selects the timeout, the expiry and the row limit. Change all
          ' three together.
          cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInEditor)
          cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInEditor)
          cache.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_CheckInEditor)

          Dim dbConnection As New Connection
          Dim sqlAdapter As New SqlDataAdapter
          Dim sqlDataTable As New DataTable
          Dim sqlCommand As SqlCommand
          Dim procStarted As Long = DateTime.Now.Ticks
          cache.Parameters = cache.SQLParameters

          Try
            ' The outer Finally hides the hourglass on every return path.
            APSV.ShowDALHourGlass?.Invoke()

            'Get SQL Connection
            Dim connectionOk As Boolean = dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
            If Not connectionOk Then
              Throw New Exception(dbConnection.ConnectionError)
            End If

            'Setup Stored Proc and Parameters
            sqlCommand = New SqlCommand With {
              .Connection = dbConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cache.QueryTimeout,
              .CommandText = cache.ProcName
            }
            sqlCommand.Parameters.AddRange(cache.SQLParameters.ToArray)

            'Execute Stored Proc
            sqlAdapter.SelectCommand = sqlCommand
            ' Suspends notifications, index upkeep and constraint checks during Fill. EndLoadData
            ' applies them afterwards.
            sqlDataTable.BeginLoadData()
            sqlAdapter.Fill(sqlDataTable)
            sqlDataTable.EndLoadData()

            'Handle MaxRows
            'Only store and return allowed number of rows and notify MaxRows=True
            If sqlDataTable.Rows.Count > cache.MaxRows Then
              cache.IsMaxRows = True
              sqlDataTable = sqlDataTable.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
            End If

            'Store Data
            cache.MasterData = sqlDataTable
            ' Only a load that completes is cached, so a failed call is retried on the next Get.
            CacheItemList.Add(cache)
            cache.Finalise(userName, procStarted)

          Catch ex As SqlException
            cache.Finalise(userName, procStarted, sqlException:=ex)
          Catch ex As Exception
            cache.Finalise(userName, procStarted, exception:=ex)
          Finally
            dbConnection?.CloseConn()
            dbConnection.Dispose()
            sqlAdapter.Dispose()
          End Try

          ' A failed load returns here, without the MaxRows handler.
          If Not cache.Success Then
            Return cache
          End If

        End If '/CacheItem.MasterData Is Nothing

        ' This also runs for a reused truncated entry, so the handler fires on every hit.
        If cache.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(cache)
        End If

        Return cache

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace

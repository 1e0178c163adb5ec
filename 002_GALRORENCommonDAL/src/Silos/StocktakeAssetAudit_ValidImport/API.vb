' Fetches one stored procedure's rows for an optional stocktake id and keeps them in an in-memory
' cache per instance. Get removes expired entries first and reuses the newest entry matching the
' id. On a miss it runs the procedure, limits the rows to MaxRows and stores the result. CacheItem
' carries the key and the SQL parameters. APSV hooks drive a busy indicator and receive capped
' results.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.StocktakeAssetAudit_ValidImport
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' The queue behind the default BlockingCollection lets the expiry sweep in Get see each entry
  ''' once per pass.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "StocktakeAssetAudit_ValidImport"
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Counts entries with that id and is True for exactly one; zero or several give False.
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
    End Get
  End Property
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional StocktakeID As Integer? = Nothing) As CacheItem

    Dim governingItem As New CacheItem(StocktakeID)
    governingItem.ProcName = "usp_GetStocktakeAssetAudit_ValidImport"
    governingItem.RootName = "StocktakeAssetAudit_ValidImport"
    governingItem.RootDisplayName = "StocktakeAssetAudit_ValidImport"

    Dim cacheItemErrorMessage As String = vbNullString

    APSV.LastActivityDateTime = Date.Now
    'HourGlass START
    Try

      'First clear any expired Items
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        ' Dequeues each entry and adds it back at the end only when its expiry is still in the
        ' future.
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'Try to obtain a cached result (if it exists)
      For Each cci In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' Ordering by descending expiry makes the latest load win when several match; capped
        ' entries are reused as well.
        If cci.IsMaxRows Then
          If cci.StocktakeID.ExactMatch(StocktakeID) Then
            governingItem = cci
            Exit For
          End If
        Else
          If cci.StocktakeID.ExactMatch(StocktakeID) Then
            governingItem = cci
            Exit For
          End If
        End If

      Next

      If governingItem.MasterData Is Nothing Then
        ' The load time in ticks becomes the id that CacheExists checks.
        governingItem.CacheItemID = DateTime.Now.Ticks
        governingItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit_ValidImport)
        governingItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit_ValidImport)
        governingItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeAssetAudit_ValidImport)
        Using sqlConnection As New Connection
          Dim sqlCommand As SqlCommand
          Dim sqlDataAdapter As New SqlDataAdapter
          Dim dataTable As New DataTable
          Dim startDateTime = DateTime.Now.Ticks
          ' SQLParameters returns a new list per read, so the stored copy and the command's set
          ' are separate.
          governingItem.Parameters = governingItem.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open is thrown so that the general Catch hands it to Finalise.
            If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(sqlConnection.ConnectionError)
            sqlCommand = New SqlCommand With {.Connection = sqlConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = governingItem.QueryTimeout, .CommandText = governingItem.ProcName}
            'Add the parameters
            sqlCommand.Parameters.AddRange(governingItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            dataTable.BeginLoadData()
            sqlDataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            Dim rowCount = dataTable.Rows.Count
            ' With no MaxRows value the comparison is Nothing and no rows are cut. Example:
            ' MaxRows 200 and 350 rows keeps the first 200 and flags IsMaxRows. With MaxRows 0 and
            ' any rows, CopyToDataTable throws and the general Catch handles it.
            If rowCount > governingItem.MaxRows Then
              governingItem.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(governingItem.MaxRows.Value).CopyToDataTable
            End If
            governingItem.MasterData = dataTable

            'Add to the cache
            CacheItemList.Add(governingItem)

            ' The cache only gains successful loads. Failures skip the Add and give Finalise the
            ' SqlException as the fifth argument or any other exception as the fourth.
            governingItem.Finalise(cacheItemErrorMessage, startDateTime, Nothing, Nothing, Nothing, False)
          Catch sqlEx As SqlException
            governingItem.Finalise(cacheItemErrorMessage, startDateTime, Nothing, Nothing, sqlEx, False)
          Catch ex As Exception
            governingItem.Finalise(cacheItemErrorMessage, startDateTime, Nothing, ex, Nothing, False)
          Finally
            If sqlConnection IsNot Nothing Then sqlConnection.CloseConn()
            sqlDataAdapter.Dispose()
          End Try
        End Using
        'Return an error (as this item failed)
        If Not governingItem.Success Then Return governingItem
      End If

      ' Runs for cached results too, so a reused capped result triggers the handler again.
      If governingItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(governingItem)
      Return governingItem
    Finally
      ' Runs on every exit path, including cache hits, although Show only runs on a miss.
      APSV.HideDALHourGlass?.Invoke()
    End Try 'HourGlass END

  End Function
End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
  Inherits Framework.CacheItem
  ''' <summary>
  ''' Used both as the cache match key and as the procedure's single parameter; Nothing is allowed.
  ''' </summary>
  Public Property StocktakeID As Integer?


  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID)
      }
    End Get
  End Property

  ''' <summary>
  ''' A copy of SQLParameters, so changes to the returned list do not reach the item.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim results As New List(Of SqlParameter)
      results.AddRange(SQLParameters)
      Return results
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Sub New(StocktakeID As Integer?)
    Me.StocktakeID = StocktakeID
  End Sub
End Class
End Namespace

' Serves conveyor-list sales order line data from a per-instance cache in front of the
' usp_GetSalesOrderLine_ConveyorList stored procedure. Get drops expired entries from
' CacheItemList and then looks for a cached item whose filters cover the request. Only when none
' is found does it query the database and cache the new result. Either way, ApplyLinq narrows the
' rows to the requested filters and returns a separate CacheItem, and the hourglass callbacks wrap
' the whole call.
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_ConveyorList
  Public Class API
    ''' <summary>
    ''' True only when exactly one cached item has the given id; no match and duplicate matches both
    ''' give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (
                (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
              )
      End Get
    End Property

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_ConveyorList"

    'Private DB
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                         Optional AssetModelID As Integer? = Nothing,
                         Optional AssetSerialNo As String = Nothing,
                         Optional AssetTypeID As Integer? = Nothing,
                         Optional ManufacturerID As Integer? = Nothing
                        ) As CacheItem

      ' Starts with the request filters and no MasterData; if no cached item replaces it below,
      ' the Nothing MasterData is what triggers the database query.
      Dim qResult As New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ManufacturerID) With {
        .ProcName = "usp_GetSalesOrderLine_ConveyorList",
        .RootName = "SalesOrderLine_ConveyorList",
        .RootDisplayName = "SalesOrderLine_ConveyorList"
      }

      Dim colNames As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        'Remove expired cache items
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          ' Each pass takes one item and re-adds it only if its expiry is still in the future;
          ' Count passes visit each item present at the start once, in the default queue order.
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItem)
        Next

        'Get the most recently cached item in the list.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A MaxRows item holds only the first MaxRows rows of its query, so it is reused only
          ' when all four filters match exactly.
          If cachedItem.IsMaxRows Then
            'We always get ALL the records in the table on the first call for MaxRows tables.  We then LINQ it.
            If Not GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) OrElse
              Not GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) OrElse
              Not GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) OrElse
              Not GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
              Continue For
            End If

            'Ok to use this cache item as it was obtained in full without any filtering.
            qResult = cachedItem
            Exit For
          Else
            'We are looking for an exact match if the key/foreign key value is not Nothing, else NULL is ok.
            If cachedItem.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.AssetModelID, AssetModelID) Then
              If cachedItem.AssetSerialNo Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.AssetSerialNo, AssetSerialNo) Then
                If cachedItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.AssetTypeID, AssetTypeID) Then
                  If cachedItem.ManufacturerID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.ManufacturerID, ManufacturerID) Then
                    qResult = cachedItem
                    Exit For
                  End If
                End If
              End If
            End If
          End If
        Next

        'Check if need to query the DB
        If qResult.MasterData Is Nothing Then
          qResult.CacheItemID = Date.Now.Ticks
          ' The timeout, expiry minutes and row cap all come from DataLayer settings keyed by this
          ' procedure.
          qResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ConveyorList)
          qResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ConveyorList)
          qResult.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ConveyorList)

          Dim db As New Framework.Connection
          Dim proc As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim appStarted As Long = Date.Now.Ticks

          qResult.Parameters = qResult.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception, so the generic Catch records it through
            ' Finalise.
            If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

            proc = New SqlClient.SqlCommand With {
              .Connection = db.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = qResult.QueryTimeout,
              .CommandText = qResult.ProcName
            }
            proc.Parameters.AddRange(qResult.SQLParameters.ToArray)
            da.SelectCommand = proc

            dt.BeginLoadData() 'Turns off notifications, index maintenance, and constraints while loading data
            da.Fill(dt)
            dt.EndLoadData()

            'Max rows
            If dt.Rows.Count > qResult.MaxRows Then
              ' Keeps only the first MaxRows rows and flags the item; e.g. MaxRows 500 with 620
              ' rows returned stores 500 rows with IsMaxRows True.
              qResult.IsMaxRows = True
              dt = (From row In dt).Take(qResult.MaxRows).CopyToDataTable
            End If

            qResult.MasterData = dt

            ' Added only after a successful fill, so a failing query leaves the cache unchanged.
            CacheItemList.Add(qResult)

            qResult.Finalise(colNames, appStarted)

          Catch pEx As SqlClient.SqlException
            qResult.Finalise(colNames, appStarted, , , pEx)
          Catch ex As Exception
            qResult.Finalise(colNames, appStarted, , ex)
          Finally
            db?.CloseConn()
            db.Dispose()
            da.Dispose()
          End Try

          ' On failure the unfiltered item is returned and ApplyLinq is skipped.
          If Not qResult.Success Then Return qResult
        End If

        If qResult.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(qResult)

        ' ApplyLinq builds a new item with its own table, so callers never hold the cached one.
        Return qResult.ApplyLinq(AssetModelID,
                                 AssetSerialNo,
                                 AssetTypeID,
                                 ManufacturerID
                                )
      Finally
        ' Runs on every exit, including the early failure return.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function


  End Class
End Namespace

' Reads transfer lines for a sales order through usp_GetSalesOrderTransferLine_ValidImport and
' keeps the results in a BlockingCollection cache keyed by SalesOrderID. Get first drops expired
' entries, then reuses the matching cached item with the latest expiry. Only when nothing matches
' does it open a connection, fill a DataTable, cap it at MaxRows and add the new item to
' CacheItemList. Load errors are recorded on the returned item rather than thrown.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers.APSV

Namespace Silos.SalesOrderTransferLine_ValidImport
  Public Class API

#Region " Fields "

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Properties "

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderTransferLine_ValidImport"

#End Region

#Region " CacheExists "

    ''' <summary>
    ''' True only when exactly one cached item has the given ID; no match or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Dim cacheItems = From item In CacheItemList
                         Where item.CacheItemID = id
        Return cacheItems.Count = 1
      End Get
    End Property

#End Region

#Region " Get "

    Public Function [Get](Optional ByVal SalesOrderID As System.Int32? = Nothing) As CacheItem

      Dim cacheItem As New CacheItem(SalesOrderID)
      cacheItem.ProcName = "usp_GetSalesOrderTransferLine_ValidImport"
      cacheItem.RootName = "SalesOrderTransferLine_ValidImport"
      cacheItem.RootDisplayName = "SalesOrderTransferLine_ValidImport"

      Dim errorMessage As String = Nothing
      LastActivityDateTime = DateTime.Now

      Try

        '' Clear expired cacheItems ''
        For i As Integer = 1 To CacheItemList.Count
          Dim expiredItem As CacheItem = Nothing
          ' The count is read once, and BlockingCollection's default queue takes from the front
          ' and adds to the back, so each item present at the start is examined once. Items whose
          ' ExpiryDateTime is not later than now are dropped. If another thread empties the list
          ' first, TryTake fails and nothing is re-added.
          If CacheItemList.TryTake(expiredItem) AndAlso expiredItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(expiredItem)
        Next

        '' Check for matching data and if so use that ''
        For Each matchItem As CacheItem In From item In CacheItemList
                                           Order By item.ExpiryDateTime Descending
          ' Both branches require an exact SalesOrderID match. Because items are ordered newest
          ' expiry first, the freshest item wins when several share the same ID.
          If matchItem.IsMaxRows Then
            '' This is a maxed result so can only use it in the correct context... ''
            If Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(matchItem.SalesOrderID, SalesOrderID) Then
              cacheItem = matchItem
              Exit For
            End If
          Else
            If Global.GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(matchItem.SalesOrderID, SalesOrderID) Then
              cacheItem = matchItem
              Exit For
            End If
          End If
        Next

        '' Flagged for a fresh load ''
        If cacheItem.MasterData Is Nothing Then

          ' Reaching here means no match was found, so MasterData is still Nothing. The current
          ' ticks become the item's ID, and the timeout, expiry minutes and row cap are looked up
          ' for this procedure.
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_ValidImport)
          cacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_ValidImport)
          cacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderTransferLine_ValidImport)

          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim dataAdaptor As New SqlClient.SqlDataAdapter
          Dim dataTable As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            ' Show only fires for a fresh load, while the outer Finally hides the hourglass on
            ' every path.
            ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
            }

            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            dataAdaptor.SelectCommand = cmd

            '' Retrieve the resultset from DB ''
            dataTable.BeginLoadData()
            ' After the fill, the cap keeps only the first MaxRows rows. For example, with MaxRows
            ' 500 and 620 returned rows, IsMaxRows becomes True and 500 rows remain.
            dataAdaptor.Fill(dataTable)
            dataTable.EndLoadData()

            '' Limit number of rows ''
            If dataTable.Rows.Count > cacheItem.MaxRows Then
              '' Set IsMaxRows ''
              cacheItem.IsMaxRows = True
              '' Reduce the rows to the Max Row size ''
              dataTable = (From row As DataRow In dataTable
                           Take cacheItem.MaxRows).CopyToDataTable() ' After take(X) we now just have X DataRows...
            End If

            '' Add the data to the cache item ''
            cacheItem.MasterData = dataTable

            ' Added to the cache only after MasterData is set, so a failure during the fill leaves
            ' no entry in CacheItemList.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(errorMessage, startTicks)

          Catch sqlEx As SqlClient.SqlException

            ' As with other errors, the exception is stored through Finalise and not rethrown.
            cacheItem.Finalise(errorMessage, startTicks, , , sqlEx)

          Catch ex As Exception

            cacheItem.Finalise(errorMessage, startTicks, , ex)

          Finally

            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            conn.Dispose()
            dataAdaptor.Dispose()

          End Try

          ' A failed load returns at once and skips the max-rows callback; the outer Finally still
          ' hides the hourglass.
          If Not cacheItem.Success Then
            Return cacheItem
          End If

        End If

        If cacheItem.IsMaxRows Then
          ' Fires for a reused capped item as well as a freshly loaded one, so callers are told
          ' about truncation on every call.
          HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem

      Finally
        HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class
End Namespace

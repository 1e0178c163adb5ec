' Returns permission rows for a user name. It serves them from an in-memory cache when a matching
' unexpired item exists, and otherwise runs the stored procedure and caches the loaded table. Each
' call first drops expired items from the collection, then searches the rest newest-expiry first.
' Loads with more rows than the configured limit are cut to that limit and flagged IsMaxRows. That
' flag triggers the max-rows handler for both cached and freshly loaded items. A load that throws
' before being added is returned unsuccessful and is not cached.
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports GALROREN.Common.Helpers

Namespace Silos.DBUserPermission
Public Class API

#Region "Constructors"
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub
#End Region

#Region "Methods"

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "DBUserPermission"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' Needs exactly one item with the ID. CacheItemID values come from Date.Now.Ticks at load
      ' time.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional UserName As String = Nothing) As CacheItem

    Dim dataCacheItem As CacheItem = New CacheItem(UserName)
    dataCacheItem.ProcName = "usp_Permissions_GetDBUserPermission"
    dataCacheItem.RootName = "DBUserPermission"
    dataCacheItem.RootDisplayName = "DBUserPermission"

    Dim ErrMessage As String = Nothing

    APSV.LastActivityDateTime = Date.Now

    Try

      Dim item As CacheItem

      ' The loop count is fixed at the start, so each existing item is taken once and re-added
      ' only if unexpired. For example, with 3 items and 1 expired, 2 remain.
      For i As Integer = 1 To CacheItemList.Count
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      ' Sorting by expiry descending makes the most recently loaded matching item win.
      For Each item In From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending

        If item.IsMaxRows Then

          ' Truncated items are matched through ExactMatch, while complete items use VB string
          ' equality, where Nothing and an empty string compare equal.
          If Not GeneralHelpers.ExactMatch(item.UserName, UserName) Then
            Continue For
          End If

          dataCacheItem = item
          Exit For

        Else

          If item.UserName = UserName Then
            dataCacheItem = item
            Exit For
          End If

        End If

      Next

      ' A cache hit replaces dataCacheItem with an item that already holds data. The freshly built
      ' item has no MasterData, so only a miss reaches the database.
      If dataCacheItem.MasterData Is Nothing Then

        dataCacheItem.CacheItemID = Date.Now.Ticks
        dataCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
        dataCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)
        dataCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserPermission)

        Dim conn As New Framework.Connection

        Dim SQLCommand As SqlCommand = Nothing
        Dim SQLAdapter As New SqlDataAdapter
        Dim SQLDataTable As New DataTable

        Dim start As Long = DateTime.Now.Ticks

        ' SQLParameters builds a new list on each read. Parameters keeps one for the record, and
        ' the command gets another copy.
        dataCacheItem.Parameters = dataCacheItem.SQLParameters

        Try

          APSV.ShowDALHourGlass?.Invoke

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          SQLCommand = New SqlCommand With {.Connection = conn.Conn,
                                            .CommandType = CommandType.StoredProcedure,
                                            .CommandTimeout = dataCacheItem.QueryTimeout,
                                            .CommandText = dataCacheItem.ProcName}
          SQLCommand.Parameters.AddRange(dataCacheItem.SQLParameters.ToArray)

          SQLAdapter.SelectCommand = SQLCommand

          SQLDataTable.BeginLoadData()
          SQLAdapter.Fill(SQLDataTable)
          SQLDataTable.EndLoadData()

          Dim RowCount As Integer = SQLDataTable.Rows.Count

          ' Example: with MaxRows 500 and 620 returned rows, the first 500 are kept and the item
          ' is flagged as truncated.
          If RowCount > dataCacheItem.MaxRows Then
            dataCacheItem.IsMaxRows = True
            SQLDataTable = SQLDataTable.AsEnumerable.Take(dataCacheItem.MaxRows).CopyToDataTable
          End If

          dataCacheItem.MasterData = SQLDataTable

          ' Added only after the table is loaded, so an exception earlier in the Try leaves the
          ' cache unchanged.
          CacheItemList.Add(dataCacheItem)

          dataCacheItem.Finalise(ErrMessage, start,,,)

        Catch dbEx As SqlException
          dataCacheItem.Finalise(ErrMessage, start,,, dbEx)
        Catch generalEx As Exception
          dataCacheItem.Finalise(ErrMessage, start,, generalEx)
        Finally

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          SQLAdapter.Dispose()

        End Try

        ' Failures return here and skip the max-rows handler.
        If Not dataCacheItem.Success Then
          Return dataCacheItem
        End If

      End If

      If dataCacheItem.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(dataCacheItem)
      End If

      Return dataCacheItem

    Finally
      ' Hide runs on every exit, including cache hits where the indicator was never shown.
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function
#End Region

#Region "Properties"

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

End Class
End Namespace

' Reads and saves per-user option settings through two stored procedures, and keeps read results
' in memory for each API instance. Get first drops expired CacheItems, then reuses the newest item
' whose DBUserID matches. On a miss it queries the database, caps the rows at MaxRows and caches
' only successful reads. Save runs the save procedure, returns the output DBUserID and expires
' save-related cache whether or not it succeeded. Both methods update the shared
' APSV.LastActivityDateTime and call the APSV hourglass callbacks, hiding the hourglass in a
' Finally block.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DBUser_Options
  Public Class API
    ''' <summary>
    ''' Set once in the constructor and passed to every OpenConn call in Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>All <see cref="CacheItem"/>s associated with this Silo in this instance of GALROREN.Common.DAL</summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    ''' <summary>Name of the Cache Silo in this instance of GALROREN.Common.DAL</summary>
    Friend Property CacheName As String = "DBUser_Options"
    ''' <summary>
    ''' If True, indicates that one or more <see cref="CacheItem"/>s already exists in memory for the given criteria
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item carries this ID; zero matches or duplicates give False.
        ' Get sets IDs from DateTime.Now.Ticks.
        Return (From item In CacheItemList
                Where item.CacheItemID = id
               ).Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' On a cache hit the stored CacheItem instance itself is returned, so every caller asking for
    ''' that DBUserID shares one object.
    ''' </summary>
    Public Function [Get](Optional DBUserID? As Integer = Nothing) As GALROREN.Common.DAL.Silos.DBUser_Options.CacheItem
      ' This template is only a placeholder for a miss. A cache hit replaces it, and its
      ' MasterData stays Nothing until a query fills it.
      Dim cacheItem = New GALROREN.Common.DAL.Silos.DBUser_Options.CacheItem(
				DBUserID
			) With {
				.ProcName = "usp_Permissions_GetDBUser_Options",
				.RootName = "DBUser_Options",
				.RootDisplayName = "DBUser_Options"
			}
      Dim debugData As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try
        ' The loop runs once per item present at the start. Each pass takes one item and puts it
        ' back only if it has not expired. Example: with 3 items, 1 of them expired, the
        ' collection holds 2 afterwards.
        For i As Integer = 1 To CacheItemList.Count
          Dim itemToRemove As CacheItem = Nothing
          If CacheItemList.TryTake(itemToRemove) AndAlso itemToRemove.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(itemToRemove)
        Next

        'Attempt to use the latest CacheItem object containing the requested dataset
        For Each item In (From ci In Me.CacheItemList Order By ci.ExpiryDateTime Descending)
          ' Items are scanned newest expiry first, and the first ExactMatch on DBUserID ends the
          ' search, so the latest matching item wins.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
              cacheItem = item
              Exit For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) Then
              cacheItem = item
              Exit For
            End If
          End If
        Next

        ' Cached items always have MasterData set before they are added, so Nothing here means
        ' nothing matched.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_Options)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_Options)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_Options)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procStart As Long = DateTime.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand With {
             .Connection = conn.Conn,
             .CommandType = CommandType.StoredProcedure,
             .CommandTimeout = cacheItem.QueryTimeout,
             .CommandText = cacheItem.ProcName
            }
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            'Set CacheItems to MaxRows to avoid returning a massive dataset to the web site
            Dim rowCount = dt.Rows.Count
            ' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
            ' IsMaxRows is set, which later triggers HandleDALIsMaxRows.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
            End If

            cacheItem.MasterData = dt
            ' Reached only after Fill succeeds, so failed reads are never cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(debugData, procStart)
          Catch sEx As SqlException
            cacheItem.Finalise(debugData, procStart, , , sEx)
          Catch ex As Exception
            cacheItem.Finalise(debugData, procStart, , ex)
          Finally
            ' Runs on success and failure, releasing the connection and the adapter.
            conn?.CloseConn() : conn.Dispose() : da.Dispose()
          End Try

          ' A failed item is returned without the MaxRows callback; the outer Finally still hides
          ' the hourglass.
          If Not cacheItem.Success Then Return cacheItem
        End If

        If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

        Return cacheItem
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' DBUserID goes in and comes back as an InputOutput parameter, and the value the procedure
    ''' sets becomes ReturnValue.
    ''' </summary>
    Public Function Save(DBUserID? As Integer, IsAutoCollapseFilterPanel As Boolean, IsAutoCollapseLeftMenu As Boolean, DefaultLocationID? As Integer) As ProcResult
      Dim paras As New List(Of SqlParameter)
      Dim debugData As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try
        paras.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
        paras.Add(ParameterHelper.CreateParameter("IsAutoCollapseFilterPanel", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseFilterPanel))
        paras.Add(ParameterHelper.CreateParameter("IsAutoCollapseLeftMenu", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseLeftMenu))
        paras.Add(ParameterHelper.CreateParameter("DefaultLocationID", SqlDbType.Int, ParameterDirection.Input, DefaultLocationID))

        Dim procResult As New ProcResult With {
          .ProcName = "usp_Permissions_SaveDBUser_Options",
          .RootName = "DBUser_Options",
          .Parameters = paras,
          .ProcType = Constants.Enums.ProcType.SAVE
        }
        APSV.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim procStart As Long = DateTime.Now.Ticks

        Try
          If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser_Options),
            .CommandText = procResult.ProcName
          }
          cmd.Parameters.AddRange(paras.ToArray)
          cmd.ExecuteNonQuery()
          ' A missing output is turned into an exception, which the Catch below records in
          ' procResult rather than letting it propagate.
          If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")

          procResult.ReturnValue = cmd.Parameters("@DBUserID").Value

          ' Skipped when APSV.IsWeb is set; otherwise a fixed number is passed to
          ' DBWebCacheExpiry.Save.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16568)
          procResult.Finalise(debugData, procStart)
        Catch sEx As SqlException
          procResult.Finalise(debugData, procStart, , , sEx)
        Catch ex As Exception
          procResult.Finalise(debugData, procStart, , ex)
        Finally
          ' Runs in Finally, so save-related cache is expired even when the save fails.
          CacheExpiry.ExpireSaveRelatedCache()
          conn?.CloseConn() : conn.Dispose()
        End Try

        ' The caller checks the finalised ProcResult for success, since errors are caught and
        ' stored, not thrown.
        Return procResult
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace

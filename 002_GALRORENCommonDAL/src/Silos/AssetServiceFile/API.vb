' Reads, saves and deletes AssetServiceFile rows through stored procedures and keeps read results
' in an in-memory list on the instance. Get drops expired entries, reuses a cached result that can
' answer the requested AssetServiceItemID, or else runs usp_GetAssetServiceFile, caps the rows at
' the configured maximum and caches them. It then returns a filtered copy made by
' CacheItem.ApplyLinq. Save and Delete run their procedures and, whatever the outcome, call
' CacheExpiry to clear this cache and several related ones. Database errors are recorded through
' Finalise on the returned object instead of being thrown.
Imports System.ComponentModel
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports SDD = System.Data


Namespace Silos.AssetServiceFile

  Public Class API

  ''' <summary>
  ''' Supplies server, database and login for every connection opened below.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Cached Get results. CacheExpiry empties the list reached through
  ''' APSV.DataLayer.AssetServiceFile after each save or delete.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "AssetServiceFile"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id, so both zero and duplicate matches
      ' give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

    ''' <summary>
    ''' Passing Nothing asks for the rows of every AssetServiceItemID.
    ''' </summary>
    Public Function [Get](Optional AssetServiceItemID As Integer? = Nothing) As CacheItem

      ' Starts without MasterData. It only gains data from a cache hit, and the check below uses
      ' that to decide on a database load.
      Dim cacheData As New CacheItem(AssetServiceItemID)
      cacheData.ProcName = "usp_GetAssetServiceFile"
      cacheData.RootName = "AssetServiceFile"
      cacheData.RootDisplayName = "AssetServiceFile"

      Dim err As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ' Runs once per item counted at the start. BlockingCollection defaults to a queue, so each
        ' item is taken from the front and re-added at the back only if still unexpired, and
        ' expired items drop out.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next
        ' Latest expiry first, so the most recently loaded matching entry wins.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated set may lack rows for other ids, so it is reused only for the exact same
          ' AssetServiceItemID.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.AssetServiceItemID, AssetServiceItemID) Then
              cacheData = item
              Exit For
            End If
          ElseIf item.AssetServiceItemID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetServiceItemID, AssetServiceItemID) Then
            cacheData = item
            Exit For
          End If
        Next

        '  If no data in cache then load from database
        If cacheData.MasterData Is Nothing Then

          ' Cache miss. Timeout, lifetime and row cap are read from the data layer's settings for
          ' this procedure.
          cacheData.CacheItemID = Date.Now.Ticks
          cacheData.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetAssetServiceFile)
          cacheData.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetAssetServiceFile)
          cacheData.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetAssetServiceFile)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim sda As New SqlDataAdapter
          Dim dTable As New DataTable
          Dim cacheItemID As Long = Date.Now.Ticks

          cacheData.Parameters = cacheData.SQLParameters

          Try

            ' The hourglass is shown only on the database path but is hidden by the outer Finally
            ' on every path.
            APSV.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception, so the catch blocks below finalise the item with
            ' the connection error.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = SDD.CommandType.StoredProcedure,
              .CommandTimeout = cacheData.QueryTimeout,
              .CommandText = cacheData.ProcName
            }

            cmd.Parameters.AddRange(cacheData.SQLParameters.ToArray)

            sda.SelectCommand = cmd
            dTable.BeginLoadData()
            sda.Fill(dTable)
            dTable.EndLoadData()
            ' A MaxRows of Nothing makes the comparison Nothing, which If treats as False, so
            ' nothing is truncated. With MaxRows 500 and 620 rows fetched, IsMaxRows becomes True
            ' and the first 500 rows are kept.
            If dTable.Rows.Count > cacheData.MaxRows Then
              cacheData.IsMaxRows = True
              dTable = dTable.AsEnumerable.Take(cacheData.MaxRows.Value).CopyToDataTable
            End If

            cacheData.MasterData = dTable

            ' Only a table that filled without error reaches the cache. A thrown Fill skips this
            ' line.
            CacheItemList.Add(cacheData)

            cacheData.Finalise(err, cacheItemID)

          Catch ex As SqlException
            cacheData.Finalise(err, cacheItemID, sqlException:=ex)
          Catch ex As Exception
            cacheData.Finalise(err, cacheItemID, exception:=ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            sda.Dispose()
          End Try

          ' On failure the unfiltered item, carrying the error recorded by Finalise, is returned
          ' instead of a filtered copy.
          If Not cacheData.Success Then Return cacheData
        End If

        If cacheData.IsMaxRows Then
          ' Lets the host react to a truncated result, whether it came from the cache or from a
          ' fresh load.
          APSV.HandleDALIsMaxRows?.Invoke(cacheData)
        End If

        ' Callers get new tables filtered to the requested id rather than the cached table itself.
        Return cacheData.ApplyLinq(AssetServiceItemID)

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    ''' <summary>
    ''' The AssetServiceFileID parameter is InputOutput, and the procedure's output value for it
    ''' becomes ReturnValue.
    ''' </summary>
    Public Function Save(AssetServiceFileID As Integer?, AssetServiceItemID As Integer?, FileRefID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

      Dim params As New List(Of SqlParameter)
      Dim result As New ProcResult
      Dim err As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try
        params.Add(ParameterHelper.CreateParameter("AssetServiceFileID", SDD.SqlDbType.Int, SDD.ParameterDirection.InputOutput, AssetServiceFileID))
        params.Add(ParameterHelper.CreateParameter("AssetServiceItemID", SDD.SqlDbType.Int, SDD.ParameterDirection.Input, AssetServiceItemID))
        params.Add(ParameterHelper.CreateParameter("FileRefID", SDD.SqlDbType.Int, SDD.ParameterDirection.Input, FileRefID))

        result = New ProcResult With {
          .ProcName = "usp_SaveAssetServiceFile",
          .RootName = "AssetServiceFile",
          .Parameters = params,
          .ProcType = Enums.ProcType.SAVE
        }

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cacheItemID As Long = Date.Now.Ticks
        Dim cmd As SqlCommand

        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = SDD.CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveAssetServiceFile),
            .CommandText = result.ProcName
          }

          cmd.Parameters.AddRange(params.ToArray)

          cmd.ExecuteNonQuery()

          ' A DBNull output is turned into an exception, so the catch below marks the result as
          ' failed.
          If cmd.Parameters("@AssetServiceFileID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for AssetServiceFileID")
          Else
            result.ReturnValue = cmd.Parameters("@AssetServiceFileID").Value
          End If

          If Not APSV.IsWeb Then
            ' Outside the web host, a save is recorded through DBWebCacheExpiry with a fixed code.
            APSV.DataLayer.DBWebCacheExpiry.Save(16210)
          End If

          result.Finalise(err, cacheItemID)

        Catch ex As SqlException
          result.Finalise(err, cacheItemID, sqlException:=ex)
        Catch ex As Exception
          result.Finalise(err, cacheItemID, exception:=ex)
        Finally
          ' Runs after failures too, so related caches never keep data from before the attempted
          ' change.
          CacheExpiry.ExpireSaveRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  Public Function Delete(AssetServiceFileID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

    Dim params As New List(Of SqlParameter)
    Dim result As New ProcResult
    Dim err As String = Nothing

    APSV.LastActivityDateTime = Date.Now

    Try
      params.Add(ParameterHelper.CreateParameter("AssetServiceFileID", SDD.SqlDbType.Int, SDD.ParameterDirection.Input, AssetServiceFileID))

      result = New ProcResult With {
        .ProcName = "usp_DeleteAssetServiceFile",
        .RootName = "AssetServiceFile",
        .Parameters = params,
        .ProcType = Enums.ProcType.DELETE
      }

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection
      Dim cacheItemID As Long = Date.Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        Dim cmd As New SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = SDD.CommandType.StoredProcedure,
          .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteAssetServiceFile),
          .CommandText = result.ProcName
        }

        cmd.Parameters.AddRange(params.ToArray)
        cmd.ExecuteNonQuery()

        ' Outside the web host, a delete is recorded through DBWebCacheExpiry with its own fixed
        ' code.
        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(16208)

        result.Finalise(err, cacheItemID)

      Catch ex As SqlException
        result.Finalise(err, cacheItemID, sqlException:=ex)
      Catch ex As Exception
        result.Finalise(err, cacheItemID, exception:=ex)
      Finally
        ' Clears the same caches as a save, even when the delete failed.
        CacheExpiry.ExpireDeleteRelatedCache()
        conn?.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  End Class
End Namespace

' Loads the update-script rows from a stored procedure that takes no parameters, and keeps the
' results in a thread-safe list of cache items. Get first drops expired items, then returns the
' one with the latest expiry. It queries the database only when no cached item remains. A fresh
' result is trimmed to the configured row limit, stored, and finalised with its timing and any
' error. Timeouts, expiry, row limits and the busy-indicator callbacks come from the shared APSV
' state.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.RemoteServer_UpdateScript
Public Class API

#Region " Variables and Properties "

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RemoteServer_UpdateScript"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' This is True only when exactly one item has the ID, so duplicate IDs give False.
        Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Function Get "

    Public Function [Get]() As CacheItem
      Dim retVal As New CacheItem

      retVal.ProcName = "usp_System_GetRemoteServer_UpdateScript"
      retVal.RootName = "RemoteServer_UpdateScript"
      retVal.RootDisplayName = "RemoteServer_UpdateScript"

      Dim errorMsg As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        ' The loop bound is evaluated once. The default backing queue takes from the front and
        ' adds to the back, so each item is checked once, and only unexpired ones are put back.
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim item As CacheItem = Nothing
          If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(item)
        Next

        ' If the list is empty, retVal stays the new item with MasterData Nothing, and that is
        ' what triggers the query.
        For Each item As CacheItem In (From item1 As CacheItem In Me.CacheItemList Order By item1.ExpiryDateTime Descending)
          retVal = item
          Exit For
        Next

        If retVal.MasterData Is Nothing Then
          ' The current tick count serves as the ID of the new item.
          retVal.CacheItemID = Date.Now.Ticks
          retVal.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)
          retVal.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)
          retVal.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)

          Dim conn As New Connection
          Dim sc_Cmd As SqlClient.SqlCommand
          Dim da_Cmd As New SqlClient.SqlDataAdapter
          Dim masterData As New DataTable

          Dim sqlExecutionStart As Long = Date.Now.Ticks

          retVal.Parameters = retVal.SQLParameters
          Try
            APSV.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            sc_Cmd = New SqlClient.SqlCommand
            With sc_Cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = retVal.QueryTimeout
              .CommandText = retVal.ProcName
              .Parameters.AddRange(retVal.SQLParameters.ToArray)
            End With 'sc_Cmd

            da_Cmd.SelectCommand = sc_Cmd
            masterData.BeginLoadData()
            da_Cmd.Fill(masterData)
            masterData.EndLoadData()

            Dim rowCount As New Integer
            rowCount = masterData.Rows.Count
            ' MaxRows Nothing means no limit. With MaxRows 100 and 150 rows fetched, the item is
            ' flagged and keeps the first 100 rows.
            If retVal.MaxRows IsNot Nothing AndAlso rowCount > retVal.MaxRows Then
              retVal.IsMaxRows = True
              masterData = (From row As DataRow In masterData Take retVal.MaxRows).CopyToDataTable
            End If

            retVal.MasterData = masterData
            ' If opening, filling or trimming throws, this Add is skipped, so a failed query is
            ' not cached.
            Me.CacheItemList.Add(retVal)

            retVal.Finalise(errorMsg, sqlExecutionStart)
          Catch sqlEx As SqlClient.SqlException
            retVal.Finalise(errorMsg, sqlExecutionStart, Nothing, Nothing, sqlEx)
          Catch ex As Exception
            retVal.Finalise(errorMsg, sqlExecutionStart, Nothing, ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            da_Cmd.Dispose()
          End Try

          ' A failed result returns before the max-rows handler runs.
          If retVal.Success = False Then Return retVal
        End If

        ' The handler also fires for a cached item that was trimmed earlier.
        If retVal.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(retVal)
        Return retVal
      Finally
        ' The hide callback runs on every exit, including cache hits where the show callback was
        ' never invoked.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

End Class
End Namespace

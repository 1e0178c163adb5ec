' Fetches all dispatch load statuses through a parameterless stored procedure and caches the
' result per API instance. Get purges expired items and returns the one with the latest expiry if
' any remain. Otherwise it queries the database, trims to the configured row limit and caches the
' new item, opening and closing its own connection each time.
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DispatchLoadStatus
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " CacheStuff "

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DispatchLoadStatus"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; zero or several give False.
  ''' </summary>
  Default ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Dim check = From c In CacheItemList Where c.CacheItemID = id
      Return (check.Count = 1)
    End Get
  End Property

#End Region

  Public Sub New(
     appDbCredentials As AppDBCredentials
  )
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get]() As CacheItem

    Dim returnValue = New CacheItem With {.ProcName = "usp_GetDispatchLoadStatus", .RootName = "DispatchLoadStatus", .RootDisplayName = "DispatchLoadStatus"}
    Dim errorIID As String = Nothing
    LastActivityDateTime = Date.Now

    Try

      ' Each item present at the start is taken once and re-added only if not yet expired.
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'use the most recent cache item
      For Each item In (From e In CacheItemList Order By e.ExpiryDateTime Descending)
        ' With no request parameters any cached item fits, so the first, latest expiry, is used.
        returnValue = item
        Exit For
      Next

      If returnValue.MasterData Is Nothing Then

        returnValue.CacheItemID = Date.Now.Ticks
        returnValue.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDispatchLoadStatus)
        returnValue.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDispatchLoadStatus)
        returnValue.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDispatchLoadStatus)

        Dim conn As Connection = New Connection
        Dim cmd As Microsoft.Data.SqlClient.SqlCommand
        Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim queryTime As Long = Date.Now.Ticks
        ' For this silo the parameter list is always empty.
        returnValue.Parameters = returnValue.SQLParameters
        Try
          ShowDALHourGlass?.Invoke()
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = returnValue.QueryTimeout, .CommandText = returnValue.ProcName}
          cmd.Parameters.AddRange(returnValue.SQLParameters.ToArray)
          da.SelectCommand = cmd
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          Dim numRows = dt.Rows.Count
          ' For example MaxRows 100 with 130 rows keeps the first 100 and sets IsMaxRows.
          If numRows > returnValue.MaxRows Then
            returnValue.IsMaxRows = True
            dt = (From row In dt Take returnValue.MaxRows).CopyToDataTable
          End If
          returnValue.MasterData = dt
          ' Only successful reads are cached, so a failure leads to a fresh query next time.
          CacheItemList.Add(returnValue)
          returnValue.Finalise(errorIID, queryTime)
        Catch ex As Microsoft.Data.SqlClient.SqlException
          returnValue.Finalise(errorIID, queryTime, Nothing, Nothing, ex)
        Catch ex As Exception
          returnValue.Finalise(errorIID, queryTime, Nothing, ex, Nothing)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          da.Dispose()
        End Try
        ' Failed reads return before the max-rows handler; the outer Finally still hides the
        ' hourglass.
        If Not returnValue.Success Then Return returnValue
      End If

      If returnValue.IsMaxRows Then
        HandleDALIsMaxRows?.Invoke(returnValue)
      End If

      Return returnValue

    Finally
      ' Runs even on cache hits, where the hourglass was never shown.
      HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace

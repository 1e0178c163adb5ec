' Reads client badge labels through a stored procedure and keeps each result in an in-memory cache
' list, and saves or deletes labels through two other procedures. Get first drops expired items,
' then reuses a cached item whose ClientID matches. Otherwise it queries, trims the result to
' MaxRows, caches it and finalises it. Save and Delete run their procedure and record the outcome
' through Finalise. Whether or not they succeed, they clear the related caches through CacheExpiry
' so that later Get calls query again. Each public method stamps LastActivityDateTime and invokes
' the optional hourglass callbacks.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientBadgeLabel
  Public Class API

    ''' <summary>
    ''' BlockingCollection lets several threads take and add items at once, and by default it is
    ''' backed by a FIFO ConcurrentQueue.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientBadgeLabel"
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal ClientID As Integer? = Nothing) As CacheItem

      ' Starts as an empty request item for this ClientID, and it is replaced if a cached item
      ' matches.
      Dim resultItem As New CacheItem(ClientID)
      resultItem.ProcName = "usp_GetClientBadgeLabel" ' eg usp_OrderSearch etc
      resultItem.RootName = "ClientBadgeLabel"
      resultItem.RootDisplayName = "ClientBadgeLabel"

      Dim methodSignature As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now()
      Try
        '// Remove expired cached items
        For i As Integer = 1 To CacheItemList.Count
              Dim cache As CacheItem = Nothing
              If CacheItemList.TryTake(cache) AndAlso cache.ExpiryDateTime > Date.Now() Then CacheItemList.Add(cache)
        Next
        '// Find the first cached item that has sufficient rows and any additional rows that we need to satisfy the user's criteria
        For Each item In (From cached As CacheItem In CacheItemList
                          Order By cached.ExpiryDateTime Descending)

          '// If we have a previous result that was greater than or equal to the required rows then see if we can filter the data ourselves
          If item.IsMaxRows Then
            ' Both branches apply the same ExactMatch test on ClientID, and the first match ends
            ' the search.
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              resultItem = item
              Exit For
            End If
          Else
            '// If criteria exactly matches an item in cache then use it!
            If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              resultItem = item
              Exit For
            End If
          End If
        Next

        ' The database is queried only when the chosen item has no data yet.
        If resultItem.MasterData Is Nothing Then

          ' The tick count gives this cache entry an ID that CacheExists can look up later.
          resultItem.CacheItemID = Date.Now.Ticks
          resultItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientBadgeLabel)
          resultItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientBadgeLabel)
          resultItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_GetClientBadgeLabel)

          Dim conn As New Connection()
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          ' Start time in ticks, which Finalise receives for timing.
          Dim utcProcStartTime As Long = Date.Now.Ticks

          resultItem.Parameters = resultItem.SQLParameters

          Try
            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = resultItem.QueryTimeout,
              .CommandText = resultItem.ProcName
            }
            cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' Example: with MaxRows 500 and 520 rows returned, the first 500 rows are kept and
            ' IsMaxRows is set, so callers are told the list is incomplete.
            If dt.Rows.Count > resultItem.MaxRows Then
              resultItem.IsMaxRows = True
              dt = (From row As DataRow In dt.AsEnumerable Take (resultItem.MaxRows)).CopyToDataTable
            End If
            resultItem.MasterData = dt
            ' The item is cached before Finalise, and only if the fill succeeded, because any
            ' exception above skips this line.
            CacheItemList.Add(resultItem)
            resultItem.Finalise(methodSignature,
                               utcProcStartTime,
                               Nothing,
                               Nothing,
                               Nothing,
                               False)

          Catch ex As SqlException
            ' A SqlException and any other exception go into different argument positions of
            ' Finalise, so the two kinds of failure stay distinct.
            resultItem.Finalise(methodSignature,
                               utcProcStartTime,
                               Nothing,
                               Nothing,
                               ex,
                               False)
          Catch ex As Exception
            resultItem.Finalise(methodSignature,
                               utcProcStartTime,
                               Nothing,
                               ex,
                               Nothing,
                               False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          '// Exit if our query was not successful
          If Not resultItem.Success Then Return resultItem

        End If

        ' Runs for both fresh and cached results, so the truncation callback fires every time a
        ' truncated list is handed out.
        If resultItem.IsMaxRows Then
          GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(resultItem)
        End If

        Return resultItem
      Finally
        ' Runs on every exit path, including a cache hit where the hourglass was never shown.
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function [Save](ByVal BadgeLabelClientID As Integer?,
                           ByVal ClientBadgeLabelID As Integer?,
                           ByVal ClientID As Integer?) As ProcResult

      Dim [Params] As New List(Of SqlParameter)
      Dim methodSignature As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now()
      Try

        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("BadgeLabelClientID", SqlDbType.Int, ParameterDirection.Input, BadgeLabelClientID))
        ' InputOutput lets the procedure send back the ID of the saved row through the same
        ' parameter.
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientBadgeLabelID", SqlDbType.Int, ParameterDirection.InputOutput, ClientBadgeLabelID))
        params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

        Dim result As New ProcResult With {
          .ProcName = "usp_SaveClientBadgeLabel",
          .RootName = "ClientBadgeLabel",
          .Parameters = params,
          .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.SAVE
        }

        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
        '// Get data from procedure
        Dim conn As New Connection()
        Dim cmd As SqlCommand
        Dim utcProcStartTime As Long = Date.Now.Ticks
        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_SaveClientBadgeLabel),
              .CommandText = result.ProcName
          }
          cmd.Parameters.AddRange([Params].ToArray)
          cmd.ExecuteNonQuery()
          ' An empty output is turned into an exception so that Finalise records a failure instead
          ' of the method returning no ID.
          If cmd.Parameters("@ClientBadgeLabelID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientBadgeLabelID")
          result.ReturnValue = DirectCast(cmd.Parameters("@ClientBadgeLabelID").Value, Integer?)

          ' Only non-web processes record this change through DBWebCacheExpiry.
          If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20330)
          result.Finalise(methodSignature, utcProcStartTime, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          result.Finalise(methodSignature, utcProcStartTime, Nothing, Nothing, ex, False)

        Catch ex As Exception
          result.Finalise(methodSignature, utcProcStartTime, Nothing, ex, Nothing, False)

        Finally
          ' Cache clearing sits in Finally, so related caches are emptied even when the save
          ' fails.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try
        Return result

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function Delete(ByVal ClientBadgeLabelID As Integer?,
                           Optional ByVal ClientID As Integer? = Nothing) As ProcResult

      Dim [Params] As New List(Of SqlParameter)
      Dim methodSignature As String = Nothing

      GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now()
      Try

        ' Only the label ID is sent to the procedure.
        params.Add((GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientBadgeLabelID", SqlDbType.Int, ParameterDirection.Input, ClientBadgeLabelID)))

        Dim result As New ProcResult With {
          .ProcName = "usp_DeleteClientBadgeLabel",
          .RootName = "ClientBadgeLabel",
          .Parameters = params,
          .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.DELETE
        }

        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
        '// Get data from procedure
        Dim conn As New Connection()
        Dim cmd As SqlCommand
        Dim utcProcStartTime As Long = Date.Now.Ticks
        Try

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
          cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_DeleteClientBadgeLabel),
              .CommandText = result.ProcName
          }
          cmd.Parameters.AddRange([params].ToArray)
          cmd.ExecuteNonQuery()

          If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20328)
          result.Finalise(methodSignature, utcProcStartTime, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          result.Finalise(methodSignature, utcProcStartTime, Nothing, Nothing, ex, False)

        Catch ex As Exception
          result.Finalise(methodSignature, utcProcStartTime, Nothing, ex, Nothing, False)

        Finally
          ' As in Save, cache clearing runs whether or not the delete succeeded.
          CacheExpiry.ExpireDeleteRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try
        Return result

      Finally
        GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID, so both zero items and duplicate
        ' items give False.
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

  End Class

End Namespace

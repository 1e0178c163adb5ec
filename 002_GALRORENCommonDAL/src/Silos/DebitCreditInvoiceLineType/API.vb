Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DebitCreditInvoiceLineType

	Partial Public Class API

    ''' <summary>
    ''' Returns the cached item matching the ID, or else queries and caches it. Failures are
    ''' reported through Finalise and Success rather than thrown.
    ''' </summary>
    Public Function [Get](Optional DebitCreditInvoiceLineTypeID As Nullable(Of Integer) = Nothing) As CacheItem
      Dim Result As New CacheItem(DebitCreditInvoiceLineTypeID)
      With Result
        .ProcName = "usp_GetDebitCreditInvoiceLineType"
        .RootName = "DebitCreditInvoiceLineType"
        .RootDisplayName = "DebitCreditInvoiceLineType"
      End With

      Dim caller As String = Nothing

      Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        'Remove expired cache items
        For Each expiredItem In CacheItemList.Where(Function(item) item.ExpiryDateTime <= Date.Now)
          CacheItemList.TryTake(expiredItem)
        Next

        ' Newest expiry comes first, so the latest copy wins when several items share an ID.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime) 'Sort by descending so we get the latest copy
          If cachedItem.IsMaxRows Then
            If Helpers.GeneralHelpers.ExactMatch(cachedItem.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID) Then
              Result = cachedItem
              Exit For
            Else
              Continue For
            End If
          End If

          If Helpers.GeneralHelpers.ExactMatch(cachedItem.DebitCreditInvoiceLineTypeID, DebitCreditInvoiceLineTypeID) Then
            Result = cachedItem
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached item matched, so the database is read.
        If Result.MasterData Is Nothing Then
          ' The tick value is the identity that CacheExists searches for.
          Result.CacheItemID = Date.Now.Ticks 'Set unique identity
          Result.QueryTimeout = Helpers.APSV.DataLayer.GetQueryTimeout(22169)
          Result.CacheExpiryMins = Helpers.APSV.DataLayer.GetCacheExpiryMins(22169)
          Result.MaxRows = Helpers.APSV.DataLayer.GetMaxRows(22169)

          Dim Conn As New Framework.Connection
          Dim SqlCommand As SqlClient.SqlCommand
          Dim SqlAdapter As New SqlClient.SqlDataAdapter
          Dim ResultDataTable As New DataTable
          Dim StartTicks As Long = Date.Now.Ticks

          Result.Parameters = Result.SQLParameters

          Try
            Helpers.APSV.ShowDALHourGlass?.Invoke()

            If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(Conn.ConnectionError)
            End If

            'Setup the command
            SqlCommand = New SqlClient.SqlCommand With {
              .Connection = Conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Result.QueryTimeout,
              .CommandText = Result.ProcName
            }
            SqlCommand.Parameters.AddRange(Result.SQLParameters.ToArray)

            SqlAdapter.SelectCommand = SqlCommand

            'Get the data
            ResultDataTable.BeginLoadData()
            SqlAdapter.Fill(ResultDataTable)
            ResultDataTable.EndLoadData()

            'Check if the MaxRows property has been exceeded
            If ResultDataTable.Rows.Count > Result.MaxRows Then
              ' Extra rows are dropped. For example, with MaxRows 500 and 620 rows returned, the
              ' first 500 are kept and the item is flagged.
              Result.IsMaxRows = True
              ResultDataTable = ResultDataTable.AsEnumerable.Take(Result.MaxRows.Value).CopyToDataTable
            End If

            Result.MasterData = ResultDataTable

            ' Only a fill that completed is cached, so a failed query is retried on the next Get.
            CacheItemList.Add(Result)

            Result.Finalise(caller, StartTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            Result.Finalise(caller, StartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            Result.Finalise(caller, StartTicks, Nothing, ex, Nothing, False)
          Finally
            If Conn IsNot Nothing Then Conn.CloseConn()
            Conn.Dispose()
            SqlAdapter.Dispose()
          End Try

          If Not Result.Success Then
            Return Result 'Get failed
          End If
        End If

        ' This also fires for a cached truncated item, so every caller learns the data is partial.
        If Result.IsMaxRows Then Helpers.APSV.HandleDALIsMaxRows?.Invoke(Result)

        Return Result

      Finally
        ' This is in the outer Finally, so it runs on cache hits too, even though the hourglass
        ' was never shown.
        Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

End Namespace

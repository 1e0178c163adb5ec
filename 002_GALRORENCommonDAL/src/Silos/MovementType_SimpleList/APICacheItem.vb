Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.Reporting
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.MovementType_SimpleList

Partial Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' An omitted flag defaults to False, which means that flag filters nothing.
  ''' </summary>
  Public Function [Get](Optional ByVal IsAllAsset As Boolean = Nothing, Optional ByVal IsAllStockLocation As Boolean = Nothing) As CacheItem
    Dim IR = New CacheItem(IsAllAsset, IsAllStockLocation)
    IR.ProcName = "usp_GetMovementType_SimpleList"
    IR.RootName = "MovementType_SimpleList"
    IR.RootDisplayName = "MovementType_SimpleList"

    Dim ErrNumber As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try

      'clean up expired items. Doesnt need to run once per IDs whatsoever, just once per query
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      '21-01-2016 Have to filter out data from cache if it was cached with a larger number of parameters
      For Each item In (From cacheItem In CacheItemList
                        Order By cacheItem.ExpiryDateTime Descending
                        Select cacheItem)
        'In the event the cached record has MaxRows AND the search has requested <= that number of rows, only filter on 'null' compatibility for other parameters
        If item.IsMaxRows Then
          'Is this cache item compatible with this request, regardless of the value for the parameter
          If Not GeneralHelpers.ExactMatch(item.IsAllAsset, IsAllAsset) OrElse Not GeneralHelpers.ExactMatch(item.IsAllStockLocation, IsAllStockLocation) Then
            ' A truncated entry is reused only when ExactMatch accepts both flags.
            Continue For
          End If

          ' OK so we have a MaxRows match, no point looking for a smaller cached item with more detail, just use this one
          IR = item
          ' The loop runs from latest to earliest expiry, so the first match found is the
          ' latest-expiring one.
          Exit For

          'Otherwise, use standard compatibility logic
        Else
          ' An entry fetched with a flag False holds rows for both values of that flag, so it
          ' serves either request. One fetched with True serves only True requests.
          If Not item.IsAllAsset OrElse (item.IsAllAsset = IsAllAsset) Then
            If Not item.IsAllStockLocation OrElse (item.IsAllStockLocation = IsAllStockLocation) Then

              'ok we have a compatible cache item, use it
              IR = item
              Exit For
            End If
          End If
        End If

      Next

      'this busy-ness may need to be moved out into a generic function
      If IR.MasterData Is Nothing Then

        ' CacheExists looks items up by this ID.
        IR.CacheItemID = Date.Now.Ticks
        ' Timeout, expiry and row limit are all read with the same key.
        IR.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovementType_SimpleList)
        IR.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovementType_SimpleList)
        IR.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovementType_SimpleList)

        Dim Conn = New Connection

        Dim SqlCmd As SqlCommand
        Dim SqlAdaptor = New SqlDataAdapter
        Dim DT = New DataTable

        Dim StartTicks As Long = Date.Now.Ticks
        IR.Parameters = IR.SQLParameters
        Try

          APSV.ShowDALHourGlass?.Invoke()

          'connect to ReportDB and get the columns into a datatable
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New System.Exception(Conn.ConnectionError)
          End If

          SqlCmd = New SqlCommand
          SqlCmd.Connection = Conn.Conn
          SqlCmd.CommandType = CommandType.StoredProcedure
          SqlCmd.CommandTimeout = IR.QueryTimeout
          SqlCmd.CommandText = IR.ProcName
          SqlCmd.Parameters.AddRange(IR.SQLParameters.ToArray())

          SqlAdaptor.SelectCommand = SqlCmd
          DT.BeginLoadData()
          SqlAdaptor.Fill(DT)
          DT.EndLoadData()

          ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and the
          ' entry is marked truncated.
          If DT.Rows.Count > IR.MaxRows Then
            IR.IsMaxRows = True
            DT = DT.AsEnumerable().Take(IR.MaxRows).CopyToDataTable()
          End If

          'Cache it
          IR.MasterData = DT
          ' Only a fill that completes is cached; a failed query adds nothing.
          CacheItemList.Add(IR)

          IR.Finalise(ErrNumber, StartTicks)

        Catch ex As SqlException
          ' SQL errors go to a different Finalise argument than other exceptions.
          IR.Finalise(ErrNumber, StartTicks, , , ex)
        Catch ex As System.Exception
          IR.Finalise(ErrNumber, StartTicks, , ex)
        Finally
          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
          SqlAdaptor.Dispose()
        End Try

        ' On failure the item returns unfiltered and ApplyLinq never runs.
        If Not IR.Success Then
          Return IR
        End If

      End If

      If IR.IsMaxRows Then
        ' Raised for reused truncated entries as well as fresh ones.
        APSV.HandleDALIsMaxRows?.Invoke(IR)
      End If

      ' Here the caller gets a filtered copy, not the cached instance.
      Return IR.ApplyLinq(IsAllAsset, IsAllStockLocation)

    Finally
      ' Runs on every exit, including the early return and exceptions.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function
End Class
End Namespace

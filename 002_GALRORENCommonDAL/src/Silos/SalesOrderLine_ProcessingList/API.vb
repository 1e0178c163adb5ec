' Serves the sales-order-line processing list through a per-instance in-memory cache of result
' sets. Each Get first drops expired entries, then looks for a cached item that can answer the
' request. Only on a miss does it call the stored procedure, cap the row count and add the new
' item to the cache. Every answer, whether from the cache or fresh, is then narrowed in memory by
' ApplyLinq on four of the IDs. The hourglass callbacks and the max-rows notification go through
' delegates on APSV.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.SalesOrderLine_ProcessingList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Properties / Methods "

  ''' <summary>
  ''' Shared by every Get on this instance; items are taken and re-added during expiry pruning.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "SalesOrderLine_ProcessingList"

  ''' <summary>
  ''' Returns True only when exactly one cached item has the ID, so duplicate IDs read as absent.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

  Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional ServiceTypeID As Integer? = Nothing) As CacheItem
    Dim criteria As CacheItem = New CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ServiceContractID, ServiceTypeID)

    criteria.ProcName = "usp_GetSalesOrderLine_ProcessingList"
    criteria.RootName = "SalesOrderLine_ProcessingList"
    criteria.RootDisplayName = "SalesOrderLine_ProcessingList"

    Dim paramName As String = Nothing

    APSV.LastActivityDateTime = Date.Now

    Try

      ' The loop bound is fixed at the starting count, so each item is taken once and re-added
      ' only if it has not expired.
      For i As Integer = 1 To CacheItemList.Count
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      ' Items with the latest expiry are tried first, so the newest matching entry wins.
      For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
        ' A truncated item holds only part of its query's rows, so it may answer only a request
        ' whose seven criteria all match exactly.
        If item.IsMaxRows Then
          If Not ExactMatch(item.DateFrom, DateFrom) OrElse
             Not ExactMatch(item.DateTo, DateTo) OrElse
             Not ExactMatch(item.AssetModelID, AssetModelID) OrElse
             Not ExactMatch(item.AssetTypeID, AssetTypeID) OrElse
             Not ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse
             Not ExactMatch(item.ServiceContractID, ServiceContractID) OrElse
             Not ExactMatch(item.ServiceTypeID, ServiceTypeID) Then
            Continue For
          End If
          criteria = item
          Exit For
        Else
          ' A complete item must match the dates and consignment client exactly. An ID it was
          ' loaded without (Nothing) covers any requested value, because ApplyLinq filters that ID
          ' afterwards. For example, an item with AssetTypeID Nothing can answer a request for
          ' AssetTypeID 5.
          If ExactMatch(item.DateFrom, DateFrom) AndAlso
             ExactMatch(item.DateTo, DateTo) AndAlso
             (item.AssetModelID Is Nothing OrElse ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
             (item.AssetTypeID Is Nothing OrElse ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
             (ExactMatch(item.ConsignmentClientID, ConsignmentClientID)) AndAlso
             (item.ServiceContractID Is Nothing OrElse ExactMatch(item.ServiceContractID, ServiceContractID)) AndAlso
             (item.ServiceTypeID Is Nothing OrElse ExactMatch(item.ServiceTypeID, ServiceTypeID)) Then
            criteria = item
            Exit For
          End If
        End If
      Next

      If criteria.MasterData Is Nothing Then
        ' The current ticks give the new cache entry its identity.
        criteria.CacheItemID = Date.Now.Ticks
        criteria.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingList)
        criteria.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingList)
        criteria.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_ProcessingList)

        Dim connection As Framework.Connection = New Framework.Connection
        Dim command As SqlCommand
        Dim sqlDataAdapter As New SqlDataAdapter
        Dim masterData As New DataTable
        Dim profilerCallRecordID As Long = Date.Now.Ticks
        criteria.Parameters = criteria.SQLParameters

        Try
          APSV.ShowDALHourGlass?.Invoke()

          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          command = New SqlCommand
          With command
            .Connection = connection.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = criteria.QueryTimeout
            .CommandText = criteria.ProcName
            .Parameters.AddRange(criteria.SQLParameters.ToArray)
          End With

          sqlDataAdapter.SelectCommand = command

          masterData.BeginLoadData()
          sqlDataAdapter.Fill(masterData)
          masterData.EndLoadData()
          Dim rows As Integer = masterData.Rows.Count
          ' If MaxRows is 1000 and 1500 rows return, only the first 1000 are kept and the item is
          ' flagged, which limits later reuse to exact matches.
          If criteria.MaxRows IsNot Nothing AndAlso rows > criteria.MaxRows Then
            criteria.IsMaxRows = True
            masterData = masterData.AsEnumerable.Take(criteria.MaxRows.Value).CopyToDataTable
          End If
          criteria.MasterData = masterData

          ' The item is cached only after a successful fill; an exception before this line leaves
          ' the cache unchanged.
          CacheItemList.Add(criteria)

          criteria.Finalise(paramName, profilerCallRecordID, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          criteria.Finalise(paramName, profilerCallRecordID, Nothing, Nothing, ex, False)
        Catch ex As Exception
          criteria.Finalise(paramName, profilerCallRecordID, Nothing, ex, Nothing, False)
        Finally

          If connection IsNot Nothing Then
            connection.CloseConn()
          End If
          connection.Dispose()
          sqlDataAdapter.Dispose()

        End Try


        ' A failed load is returned as is, without max-rows handling or filtering.
        If Not criteria.Success Then
          Return criteria
        End If

      End If

      If criteria.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(criteria)
      End If

      ' Narrows whichever item was found or loaded to the requested IDs and returns a new item, so
      ' the cached table is not altered.
      Return criteria.ApplyLinq(AssetModelID, AssetTypeID, ServiceContractID, ServiceTypeID)
    Finally
      ' Runs on every path, cache hit or miss, success or exception.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

Public Class CacheExpiry

End Class
End Namespace

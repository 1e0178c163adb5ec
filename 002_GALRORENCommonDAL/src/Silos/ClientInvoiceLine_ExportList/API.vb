' Serves export-list invoice line queries from an in-memory cache of CacheItem results, held in
' the shared CacheItemList. Get builds a candidate item from the filters, drops expired items,
' then looks for a cached item whose data can answer the request. On a miss it runs the stored
' procedure, caps the rows at MaxRows and adds the item to the list. Either way it then narrows
' the cached table to the request through ApplyLinq. APSV callbacks show and hide a busy indicator
' and are told when a result was truncated.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceLine_ExportList
  Public Class API

#Region " Private Properties "

    ''' <summary>
    ''' Used to open a new connection on each cache miss in Get.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Thread-safe list of cached results; Get takes items out and puts them back while sweeping
    ''' expired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientInvoiceLine_ExportList"

#End Region

#Region " Constructor "

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or a duplicate ID both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' HasClientPrice and HasNoClientPrice are plain Booleans, so leaving them out is the same as
    ''' passing False.
    ''' </summary>
    Public Function [Get](
          Optional AssetModelID As Integer? = Nothing,
          Optional AssetSerialNo As String = Nothing,
          Optional AssetTypeID As Integer? = Nothing,
          Optional CertificateNo As Integer? = Nothing,
          Optional ClientID As Integer? = Nothing,
          Optional ClientInvoiceID As Integer? = Nothing,
          Optional ClientPriceID As Integer? = Nothing,
          Optional DispatchLoadNo As Integer? = Nothing,
          Optional DispatchOrderNo As Integer? = Nothing,
          Optional HazardGroupID As Integer? = Nothing,
          Optional HazardousBatteryConsignmentClientID As Integer? = Nothing,
          Optional InvoiceLineTypeID As Integer? = Nothing,
          Optional ProcessedDate As Date? = Nothing,
          Optional SalesOrderID As Integer? = Nothing,
          Optional ServiceContractID As Integer? = Nothing,
          Optional SmartMeterGroupID As Integer? = Nothing,
          Optional StockLocationName As String = Nothing,
          Optional HasClientPrice As Boolean = Nothing,
          Optional HasNoClientPrice As Boolean = Nothing,
          Optional ClientInvoiceGroupID As Integer? = Nothing) As CacheItem

      ' The candidate is kept only if no cached item matches; otherwise it is replaced by the
      ' match.
      Dim CacheItem As New CacheItem(
        AssetModelID,
        AssetSerialNo,
        AssetTypeID,
        CertificateNo,
        ClientID,
        ClientInvoiceID,
        ClientPriceID,
        DispatchLoadNo,
        DispatchOrderNo,
        HazardGroupID,
        HazardousBatteryConsignmentClientID,
        InvoiceLineTypeID,
        ProcessedDate,
        SalesOrderID,
        ServiceContractID,
        SmartMeterGroupID,
        StockLocationName,
        HasClientPrice,
        HasNoClientPrice,
        ClientInvoiceGroupID
        )

      CacheItem.ProcName = "usp_GetClientInvoiceLine_ExportList"
      CacheItem.RootName = "ClientInvoiceLine_ExportList"
      CacheItem.RootDisplayName = "ClientInvoiceLine_ExportList"

      Dim ErrorMessage As String = Nothing

      APSV.LastActivityDateTime = Now

      Try

        ' Count is read once, so each item present at the start is taken once and put back only if
        ' it has not expired. With the collection's default first-in-first-out order, taking 3
        ' items with one expired leaves 2. A failed TryTake, for example when another thread
        ' emptied the list, skips that turn.
        For Index As Integer = 1 To CacheItemList.Count
          Dim QueuedItem As CacheItem = Nothing
          If CacheItemList.TryTake(QueuedItem) AndAlso QueuedItem.ExpiryDateTime > Now Then
            CacheItemList.Add(QueuedItem)
          End If
        Next

        ' The item with the latest expiry is tried first, so the freshest match is reused.
        For Each ExistingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated item holds only its first MaxRows rows, so narrowing it could miss rows.
          ' It is reused only when every filter, including Nothing values, matches the request
          ' exactly.
          If ExistingItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(ExistingItem.AssetModelID, AssetModelID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.AssetSerialNo, AssetSerialNo) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.AssetTypeID, AssetTypeID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.CertificateNo, CertificateNo) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ClientID, ClientID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ClientInvoiceID, ClientInvoiceID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ClientPriceID, ClientPriceID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.DispatchLoadNo, DispatchLoadNo) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.DispatchOrderNo, DispatchOrderNo) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.HazardGroupID, HazardGroupID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.InvoiceLineTypeID, InvoiceLineTypeID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ProcessedDate, ProcessedDate) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.SalesOrderID, SalesOrderID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ServiceContractID, ServiceContractID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.SmartMeterGroupID, SmartMeterGroupID) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.StockLocationName, StockLocationName) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.HasClientPrice, New Boolean?(HasClientPrice)) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.HasNoClientPrice, New Boolean?(HasNoClientPrice)) AndAlso
               GeneralHelpers.ExactMatch(ExistingItem.ClientInvoiceGroupID, ClientInvoiceGroupID) Then
              CacheItem = ExistingItem
              Exit For
            End If
          ElseIf (ExistingItem.AssetModelID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.AssetModelID, AssetModelID)) AndAlso
                 (ExistingItem.AssetSerialNo Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.AssetSerialNo, AssetSerialNo)) AndAlso
                 (ExistingItem.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.AssetTypeID, AssetTypeID)) AndAlso
                 (ExistingItem.CertificateNo Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.CertificateNo, CertificateNo)) AndAlso
                 (ExistingItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.ClientID, ClientID)) AndAlso
                 (ExistingItem.ClientInvoiceID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.ClientInvoiceID, ClientInvoiceID)) AndAlso
                 (ExistingItem.ClientPriceID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.ClientPriceID, ClientPriceID)) AndAlso
                 (ExistingItem.DispatchLoadNo Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.DispatchLoadNo, DispatchLoadNo)) AndAlso
                 (ExistingItem.DispatchOrderNo Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.DispatchOrderNo, DispatchOrderNo)) AndAlso
                 (ExistingItem.HazardGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.HazardGroupID, HazardGroupID)) AndAlso
                 (ExistingItem.HazardousBatteryConsignmentClientID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID)) AndAlso
                 (ExistingItem.InvoiceLineTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.InvoiceLineTypeID, InvoiceLineTypeID)) AndAlso
                 GeneralHelpers.ExactMatch(ExistingItem.ProcessedDate, ProcessedDate) AndAlso
                 (ExistingItem.SalesOrderID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.SalesOrderID, SalesOrderID)) AndAlso
                 (ExistingItem.ServiceContractID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.ServiceContractID, ServiceContractID)) AndAlso
                 (ExistingItem.SmartMeterGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.SmartMeterGroupID, SmartMeterGroupID)) AndAlso
                 (ExistingItem.StockLocationName Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.StockLocationName, StockLocationName)) AndAlso
                 (Not ExistingItem.HasClientPrice OrElse ExistingItem.HasClientPrice = HasClientPrice) AndAlso
                 (Not ExistingItem.HasNoClientPrice OrElse ExistingItem.HasNoClientPrice = HasNoClientPrice) AndAlso
                 (ExistingItem.ClientInvoiceGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(ExistingItem.ClientInvoiceGroupID, ClientInvoiceGroupID)) Then
            ' A complete item matches when each filter it set equals the request's, while a filter
            ' it left Nothing places no limit. For example, an item cached for ClientID 5 alone
            ' serves a request for ClientID 5 and SalesOrderID 9, and ApplyLinq narrows it. A flag
            ' the item left False accepts any request value. ProcessedDate must match exactly,
            ' even when Nothing, and it is not passed to ApplyLinq below.
            CacheItem = ExistingItem
            Exit For
          End If
        Next

        ' Only the new candidate lacks MasterData here, because items join the list only after
        ' their table is stored.
        If CacheItem.MasterData Is Nothing Then

          ' The ID comes from the clock ticks. Timeout, cache lifetime and row cap are looked up
          ' per procedure from the data layer.
          CacheItem.CacheItemID = Now.Ticks
          CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ExportList)
          CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ExportList)
          CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine_ExportList)

          Dim Connection As New Framework.Connection
          Dim Command As SqlCommand
          Dim Adapter As New SqlDataAdapter
          Dim Table As New DataTable
          Dim StartTicks As Long = Now.Ticks

          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into an exception so the catch blocks below record it
            ' through Finalise.
            If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(Connection.ConnectionError)
            End If

            Command = New SqlCommand With {
              .Connection = Connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
            }
            Command.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

            Adapter.SelectCommand = Command
            ' Suspends notifications, index upkeep and constraints while the adapter fills the
            ' table.
            Table.BeginLoadData()
            Adapter.Fill(Table)
            Table.EndLoadData()

            Dim RowCount As Integer = Table.Rows.Count
            ' If MaxRows is Nothing, the comparison yields Nothing and the If treats it as False,
            ' so nothing is capped. For example, with MaxRows 1000 and 1500 rows returned, the
            ' first 1000 rows are kept and IsMaxRows is set.
            If RowCount > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              Table = Table.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
            End If

            CacheItem.MasterData = Table
            ' The item is cached before Finalise runs. If anything earlier throws, the item is
            ' never added.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(ErrorMessage, StartTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' Finalise takes SQL errors and other exceptions in separate argument positions.
            CacheItem.Finalise(ErrorMessage, StartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            CacheItem.Finalise(ErrorMessage, StartTicks, Nothing, ex, Nothing, False)
          Finally
            If Connection IsNot Nothing Then
              Connection.CloseConn()
            End If
            ' Runs on both success and failure, so each cache miss releases its connection and
            ' adapter.
            Connection.Dispose()
            Adapter.Dispose()
          End Try

          ' A failed query returns the unfiltered candidate, so the caller can read its error
          ' state.
          If Not CacheItem.Success Then
            Return CacheItem
          End If

        End If

        ' Raised for both new and reused truncated items, so the caller knows the rows may be
        ' incomplete.
        If CacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        ' Narrows the cached table to the requested filters. This is how a broader cached result
        ' serves a narrower request.
        Return CacheItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, CertificateNo, ClientID, ClientInvoiceID, ClientPriceID, DispatchLoadNo, DispatchOrderNo, HazardGroupID, HazardousBatteryConsignmentClientID, InvoiceLineTypeID, SalesOrderID, ServiceContractID, SmartMeterGroupID, StockLocationName, HasClientPrice, HasNoClientPrice, ClientInvoiceGroupID)

      Finally
        ' Sits in the outer Finally, so it runs on cache hits too, even though the indicator is
        ' only shown on a miss.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class
End Namespace

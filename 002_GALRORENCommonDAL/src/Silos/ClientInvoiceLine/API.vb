' Serves client invoice line queries from an in-memory cache in front of the
' usp_GetClientInvoiceLine stored procedure. Get first drops expired entries, then looks for a
' cached result whose parameters cover the request. Only on a miss does it open a SQL connection
' with the constructor's credentials, fill a DataTable and store it as a new entry. Either way the
' chosen entry is narrowed to the request through ApplyLinq, and the cache list is shared by every
' call on one instance.
#Region " Imports "

Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports GALROREN.Common.Helpers

#End Region

Namespace Silos.ClientInvoiceLine

    ''' <summary>
    ''' Each instance keeps its own cache list, so results are reused only through the same API
    ''' object.
    ''' </summary>
    Public Class API

#Region " Private PropertiesMethods "

        ''' <summary>
        ''' Passed to OpenConn on every cache miss and never changed after construction.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' BlockingCollection with no backing collection given is FIFO, which lets the expiry sweep
        ''' in Get visit each entry once.
        ''' </summary>
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ClientInvoiceLine"

#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)

            Me._appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Indexers "

        ''' <summary>
        ''' True only when exactly one entry carries the id; no match and a duplicate id both give
        ''' False. Ids come from DateTime.Now.Ticks when an entry is fetched.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Returns a CacheItem filtered to the arguments, or, on a failed fetch, the unfiltered
        ''' item carrying the error recorded by Finalise. The same arguments drive both the cache
        ''' lookup and the final filter.
        ''' </summary>
        Public Function [Get](Optional AssetModelID As System.Nullable(Of Integer) = Nothing, Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As System.Nullable(Of Integer) = Nothing, Optional ClientID As System.Nullable(Of Integer) = Nothing, Optional ClientPriceID As System.Nullable(Of Integer) = Nothing, Optional DispatchOrderNo As System.Nullable(Of Integer) = Nothing, Optional HazardGroupID As System.Nullable(Of Integer) = Nothing, Optional InvoiceLineTypeID As System.Nullable(Of Integer) = Nothing, Optional ProcessedDate As System.Nullable(Of System.DateTime) = Nothing, Optional SalesOrderID As System.Nullable(Of Integer) = Nothing, Optional ServiceContractID As System.Nullable(Of Integer) = Nothing, Optional SmartMeterGroupID As System.Nullable(Of Integer) = Nothing, Optional CertificateNo As System.Nullable(Of Integer) = Nothing, Optional DispatchLoadNo As System.Nullable(Of Integer) = Nothing, Optional StockLocationName As String = Nothing, Optional ClientInvoiceID As System.Nullable(Of Integer) = Nothing, Optional HazardousBatteryConsignmentClientID As System.Nullable(Of Integer) = Nothing, Optional HasClientPrice As Boolean = False, Optional HasNoClientPrice As Boolean = False, Optional ClientInvoiceGroupID As System.Nullable(Of Integer) = Nothing) As CacheItem

            ' Built up front so a cache miss already holds the request's parameters and procedure
            ' name; it is replaced when a cached entry qualifies.
            Dim cacheItem As New CacheItem(AssetModelID, AssetSerialNo, AssetTypeID, ClientID, ClientPriceID, DispatchOrderNo, HazardGroupID, InvoiceLineTypeID, ProcessedDate, SalesOrderID, ServiceContractID, SmartMeterGroupID, CertificateNo, DispatchLoadNo, StockLocationName, ClientInvoiceID, HazardousBatteryConsignmentClientID, HasClientPrice, HasNoClientPrice, ClientInvoiceGroupID) With {.ProcName = "usp_GetClientInvoiceLine", .RootName = "ClientInvoiceLine", .RootDisplayName = "ClientInvoiceLine"}
            Dim currUserProfileName As String = Nothing

            ' Stamped on every call, cache hit or miss.
            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' Remove expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once; unexpired entries go back at the end of the queue and expired ones are
                    ' not put back.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Check whether MasterData already exists in cache
                For Each item In CacheItemList.OrderByDescending(Function(sortItem) sortItem.ExpiryDateTime)
                    ' item found in cache
                    If item.IsMaxRows Then
                        ' If MaxRows reached we need to look for a cacheitem with the exact same parameters
                        If Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                        ' A truncated entry holds only part of its result, so reusing it for other
                        ' parameters could miss rows; every argument must therefore equal the
                        ' stored one. Entries are tried latest-expiry first, so the longest-lived
                        ' match wins.
                        If Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.DispatchOrderNo, DispatchOrderNo) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ProcessedDate, ProcessedDate) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.CertificateNo, CertificateNo) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.DispatchLoadNo, DispatchLoadNo) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HasClientPrice, HasClientPrice) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.HasNoClientPrice, HasNoClientPrice) Then Continue For
                        If Not GeneralHelpers.ExactMatch(item.ClientInvoiceGroupID, ClientInvoiceGroupID) Then Continue For
                        cacheItem = item
                        Exit For
                    Else
                        ' If MaxRows not reached, we can use any cache item that has a bigger store or equal parameters
                        If item.AssetModelID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then Continue For
                        ' Here a stored Nothing means the entry was fetched unfiltered on that
                        ' field and so holds every row the request could need. Example: an entry
                        ' fetched with ClientID 5 alone serves a request for ClientID 5 and
                        ' ClientInvoiceID 7, and ApplyLinq narrows it later.
                        If item.AssetSerialNo IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) Then Continue For
                        If item.AssetTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then Continue For
                        If item.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        If item.ClientPriceID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientPriceID, ClientPriceID) Then Continue For
                        If item.DispatchOrderNo.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.DispatchOrderNo, DispatchOrderNo) Then Continue For
                        If item.HazardGroupID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.HazardGroupID, HazardGroupID) Then Continue For
                        If item.InvoiceLineTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.InvoiceLineTypeID, InvoiceLineTypeID) Then Continue For
                        ' ProcessedDate is compared exactly in both branches; it is not passed to
                        ' ApplyLinq, so a broader entry could not be narrowed on it.
                        If Not GeneralHelpers.ExactMatch(item.ProcessedDate, ProcessedDate) Then Continue For
                        If item.SalesOrderID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                        If item.ServiceContractID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then Continue For
                        If item.SmartMeterGroupID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.SmartMeterGroupID, SmartMeterGroupID) Then Continue For
                        If item.CertificateNo.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.CertificateNo, CertificateNo) Then Continue For
                        If item.DispatchLoadNo.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.DispatchLoadNo, DispatchLoadNo) Then Continue For
                        If item.StockLocationName IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.StockLocationName, StockLocationName) Then Continue For
                        If item.ClientInvoiceID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then Continue For
                        If item.HazardousBatteryConsignmentClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.HazardousBatteryConsignmentClientID, HazardousBatteryConsignmentClientID) Then Continue For
                        ' A stored True must match, while a stored False accepts either request
                        ' value.
                        If item.HasClientPrice AndAlso item.HasClientPrice <> HasClientPrice Then Continue For
                        If item.HasNoClientPrice AndAlso item.HasNoClientPrice <> HasNoClientPrice Then Continue For
                        If item.ClientInvoiceGroupID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientInvoiceGroupID, ClientInvoiceGroupID) Then Continue For
                        cacheItem = item
                        Exit For
                    End If
                Next

                ' No MasterData found in cache
                If cacheItem.MasterData Is Nothing Then

                    ' Entries join the list only after MasterData is set, so this branch runs when
                    ' the lookup picked none. The tick count becomes the id checked by
                    ' CacheExists.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceLine)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceLine)
                    ' Timeout, lifetime and row cap are read on each fetch, so changes in the data
                    ' layer affect only new entries.
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceLine)

                    ' create new database connection and get MasterData
                    Dim conn As New Connection
                    Dim adapter As New SqlDataAdapter
                    Dim MasterData As New DataTable
                    ' A separate tick value passed to Finalise on every path below.
                    Dim dataSetCacheItemID As Int64 = DateTime.Now.Ticks
                    Dim cmd As SqlCommand

                    ' this is needed
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is rethrown as a plain Exception so the general handler
                        ' below records it through Finalise.
                        If conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) = False Then
                            Throw New System.Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        MasterData.BeginLoadData()
                        adapter.Fill(MasterData)
                        MasterData.EndLoadData()

                        ' The query itself is unbounded; the cap is applied here. Example: MaxRows
                        ' 1000 and 1250 rows returned keeps the first 1000 and sets IsMaxRows,
                        ' forcing exact-match reuse later. When MaxRows is Nothing the comparison
                        ' is not True and nothing is cut.
                        If MasterData.Rows.Count > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            MasterData = MasterData.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = MasterData
                        ' Added before Finalise, so only entries whose fill succeeded are cached;
                        ' a failed fetch leaves the list unchanged.
                        Me.CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(currUserProfileName, dataSetCacheItemID)

                    Catch ex As SqlException
                        ' Likely a time out - inform user
                        cacheItem.Finalise(currUserProfileName, dataSetCacheItemID, Nothing, Nothing, ex)
                    Catch ex As Exception
                        ' SqlException goes to a different Finalise argument than other
                        ' exceptions, so the returned item keeps the two kinds apart.
                        cacheItem.Finalise(currUserProfileName, dataSetCacheItemID, Nothing, ex)
                    Finally
                        If conn IsNot Nothing Then
                            ' must explicitly close the connection
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed fetch returns before the max-rows handler and ApplyLinq run; the
                    ' outer Finally still hides the hourglass.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                If cacheItem.IsMaxRows Then
                    ' Fires for a truncated entry whether it was just fetched or reused from the
                    ' cache.
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' Filters the possibly broader cached table down to this request; ProcessedDate is
                ' left out because the lookup already required it to match.
                Return cacheItem.ApplyLinq(AssetModelID, AssetSerialNo, AssetTypeID, ClientID, ClientPriceID, DispatchOrderNo, HazardGroupID, InvoiceLineTypeID, SalesOrderID, ServiceContractID, SmartMeterGroupID, CertificateNo, DispatchLoadNo, StockLocationName, ClientInvoiceID, HazardousBatteryConsignmentClientID, HasClientPrice, HasNoClientPrice, ClientInvoiceGroupID)

            Finally

                ' Being in the outer Finally, this also runs on cache hits, where nothing was
                ' shown.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

End Namespace

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_List

''' <summary>
''' Reads client invoices through usp_GetClientInvoice_List.
''' </summary>
Public Class API
    ''' <summary>
    ''' Held for the life of the instance and used only when a cache miss opens a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' A thread-safe store of loaded result sets. Expired entries are purged at the start of each
    ''' Get. CacheExpiry.ExpireProcessRelatedCache empties it when an invoice status changes.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice_List"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Zero matches and duplicate IDs both give False. IDs come from Date.Now.Ticks at load
            ' time.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The date ranges and status are sent to the procedure and must match a cached entry exactly; the other filters are narrowed in memory by ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional InvoiceDateFrom As Date? = Nothing, Optional InvoiceDateTo As Date? = Nothing, Optional StatementDateFrom As Date? = Nothing, Optional StatementDateTo As Date? = Nothing, Optional ClientID As Integer? = Nothing, Optional ClientInvoiceGroupID As Integer? = Nothing, Optional ClientInvoiceGroupTypeID As Integer? = Nothing, Optional InvoiceTypeID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing, Optional InvoiceRef As String = Nothing, Optional FilterInvoiceStatusID As Integer? = Nothing, Optional InvoiceFromDate As Date? = Nothing, Optional InvoiceToDate As Date? = Nothing, Optional DivisionID As Integer? = Nothing, Optional ClientCostCentreID As Integer? = Nothing, Optional NotInClientInvoiceFileTypeID As Integer? = Nothing, Optional ClientInvoiceFileTypeID As Integer? = Nothing, Optional FilterList As String = Nothing, Optional MaxQueryTimeoutSeconds As Integer? = Nothing) As CacheItem

        ' Starts as an empty entry carrying every filter. A cache hit below replaces it, so
        ' MasterData still being Nothing later means nothing matched.
        Dim retObj As New CacheItem(InvoiceDateFrom, InvoiceDateTo, StatementDateFrom, StatementDateTo, ClientID, ClientInvoiceGroupID, ClientInvoiceGroupTypeID, InvoiceTypeID, SalesOrderID, InvoiceRef, FilterInvoiceStatusID) With {.InvoiceFromDate = InvoiceFromDate, .InvoiceToDate = InvoiceToDate, .DivisionID = DivisionID, .ClientCostCentreID = ClientCostCentreID, .NotInClientInvoiceFileTypeID = NotInClientInvoiceFileTypeID, .ClientInvoiceFileTypeID = ClientInvoiceFileTypeID, .FilterList = FilterList}
        retObj.ProcName = "usp_GetClientInvoice_List"
        retObj.RootName = "ClientInvoice_List"
        retObj.RootDisplayName = "ClientInvoice_List"

        Dim callStack As String = Nothing
        ' Updated on every call, whether it is a hit or a load.
        APSV.LastActivityDateTime = Date.Now

        Try

            ' Runs Count times over a snapshot of the size. Each pass takes one entry and re-adds
            ' it only if it has not expired. For example, with three entries of which one is
            ' expired, two remain afterwards.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Newest expiry first, so when several entries qualify, the most recently loaded one
            ' is used.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' These seven filters are never narrowed in memory, so any entry, capped or not,
                ' must match each of them exactly.
                If Not (GeneralHelpers.ExactMatch(item.InvoiceFromDate, InvoiceFromDate) AndAlso GeneralHelpers.ExactMatch(item.InvoiceToDate, InvoiceToDate) AndAlso GeneralHelpers.ExactMatch(item.DivisionID, DivisionID) AndAlso GeneralHelpers.ExactMatch(item.ClientCostCentreID, ClientCostCentreID) AndAlso GeneralHelpers.ExactMatch(item.NotInClientInvoiceFileTypeID, NotInClientInvoiceFileTypeID) AndAlso GeneralHelpers.ExactMatch(item.ClientInvoiceFileTypeID, ClientInvoiceFileTypeID) AndAlso GeneralHelpers.ExactMatch(item.FilterList, FilterList)) Then Continue For
                ' A capped entry holds only the first MaxRows rows, so narrowing it in memory
                ' could miss rows. It is reused only for the identical request.
                If item.IsMaxRows Then
                    If Not (GeneralHelpers.ExactMatch(item.InvoiceDateFrom, InvoiceDateFrom) AndAlso
                            GeneralHelpers.ExactMatch(item.InvoiceDateTo, InvoiceDateTo) AndAlso
                            GeneralHelpers.ExactMatch(item.StatementDateFrom, StatementDateFrom) AndAlso
                            GeneralHelpers.ExactMatch(item.StatementDateTo, StatementDateTo) AndAlso
                            GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso
                            GeneralHelpers.ExactMatch(item.ClientInvoiceGroupID, ClientInvoiceGroupID) AndAlso
                            GeneralHelpers.ExactMatch(item.ClientInvoiceGroupTypeID, ClientInvoiceGroupTypeID) AndAlso
                            GeneralHelpers.ExactMatch(item.InvoiceTypeID, InvoiceTypeID) AndAlso
                            GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) AndAlso
                            GeneralHelpers.ExactMatch(item.InvoiceRef, InvoiceRef) AndAlso
                            GeneralHelpers.ExactMatch(item.FilterInvoiceStatusID, FilterInvoiceStatusID)) Then Continue For

                    retObj = item
                    Exit For
                End If

                ' The date ranges and status also go to the procedure, so an uncapped entry still
                ' needs them to match exactly.
                If Not GeneralHelpers.ExactMatch(item.InvoiceDateFrom, InvoiceDateFrom) Then Continue For
                If Not GeneralHelpers.ExactMatch(item.InvoiceDateTo, InvoiceDateTo) Then Continue For
                If Not GeneralHelpers.ExactMatch(item.StatementDateFrom, StatementDateFrom) Then Continue For
                If Not GeneralHelpers.ExactMatch(item.StatementDateTo, StatementDateTo) Then Continue For
                ' An entry loaded with ClientID Nothing may serve a request with any ClientID, for
                ' example 5, without ExactMatch being consulted. ApplyLinq then narrows its rows.
                ' The next five checks follow the same rule.
                If Not (item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) Then Continue For
                If Not (item.ClientInvoiceGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientInvoiceGroupID, ClientInvoiceGroupID)) Then Continue For
                If Not (item.ClientInvoiceGroupTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientInvoiceGroupTypeID, ClientInvoiceGroupTypeID)) Then Continue For
                If Not (item.InvoiceTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.InvoiceTypeID, InvoiceTypeID)) Then Continue For
                If Not (item.SalesOrderID Is Nothing OrElse GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) Then Continue For
                If Not (item.InvoiceRef Is Nothing OrElse GeneralHelpers.ExactMatch(item.InvoiceRef, InvoiceRef)) Then Continue For
                If Not GeneralHelpers.ExactMatch(item.FilterInvoiceStatusID, FilterInvoiceStatusID) Then Continue For

                retObj = item
                Exit For
            Next


            ' No usable cached entry was found, so the list is loaded from the database.
            If retObj.MasterData Is Nothing Then
                retObj.CacheItemID = Date.Now.Ticks
                ' Limits come from per-procedure configuration. For example, a configured timeout
                ' of 120 seconds with MaxQueryTimeoutSeconds 30 becomes 30, while with 300 it
                ' stays 120.
                retObj.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice_List)
                ' A caller's MaxQueryTimeoutSeconds caps the configured timeout.
                If MaxQueryTimeoutSeconds IsNot Nothing AndAlso retObj.QueryTimeout > MaxQueryTimeoutSeconds Then retObj.QueryTimeout = MaxQueryTimeoutSeconds.Value
                retObj.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice_List)
                retObj.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice_List)

                Dim conn As New Framework.Connection
                Dim comm As SqlCommand
                Dim adaptor As New SqlDataAdapter
                Dim datatable As New DataTable

                ' The start tick count, handed to Finalise together with the outcome.
                Dim cacheSW As Long = Date.Now.Ticks

                retObj.Parameters = retObj.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke

                    ' OpenConn reports failure by returning False. The resulting exception is
                    ' caught below and recorded through Finalise rather than escaping.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    comm = New SqlCommand With {.Connection = conn.Conn,
                                                .CommandType = CommandType.StoredProcedure,
                                                .CommandTimeout = retObj.QueryTimeout,
                                                .CommandText = retObj.ProcName}

                    comm.Parameters.AddRange(retObj.SQLParameters.ToArray)

                    adaptor.SelectCommand = comm
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while the adapter fills the table.
                    datatable.BeginLoadData()
                    adaptor.Fill(datatable)
                    datatable.EndLoadData()

                    Dim rowCount As Integer = datatable.Rows.Count
                    ' When MaxRows is Nothing, the comparison yields Nothing, which If treats as
                    ' False, so no cap applies. With MaxRows 500 and 812 rows returned, the first
                    ' 500 are kept and IsMaxRows is set.
                    If rowCount > retObj.MaxRows Then
                        retObj.IsMaxRows = True
                        datatable = datatable.AsEnumerable.Take(retObj.MaxRows.Value).CopyToDataTable
                    End If

                    retObj.MasterData = datatable

                    ' Only a successful load reaches the cache. The catch branches below never add
                    ' the entry.
                    CacheItemList.Add(retObj)
                    retObj.Finalise(callStack, cacheSW)
                Catch sqlex As SqlException
                    ' Errors are recorded on the entry through Finalise instead of being rethrown
                    ' to the caller.
                    retObj.Finalise(callStack, cacheSW, , , sqlex)
                Catch ex As Exception
                    retObj.Finalise(callStack, cacheSW, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adaptor.Dispose()
                End Try
                ' A failed load is returned as it is, skipping the max-rows handler and ApplyLinq.
                If Not retObj.Success Then Return retObj
            End If

            ' Fires for capped entries whether they came from the cache or were just loaded.
            If retObj.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(retObj)

            ' Applies the six filters that the match loop let a wider cached entry satisfy.
            Return retObj.ApplyLinq(ClientID, ClientInvoiceGroupID, ClientInvoiceGroupTypeID, InvoiceTypeID, SalesOrderID, InvoiceRef)

        Finally
            ' Runs on every exit, including cache hits and early returns, even though the
            ' hourglass is shown only during a load.
            APSV.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace

Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrder_List

    ''' <summary>
    ''' Cache entry for one filter set of the sales order list. The dates, status and search text are applied by the procedure only; the other filters are also narrowed in memory by ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' When a filter is Nothing, ApplyLinq does not narrow on it, and the value is sent to the
        ''' procedure as given.
        ''' </summary>
        Public Property DeliveryFromDate As Date?
        Public Property DeliveryToDate As Date?
        Public Property ConsignmentClientID As Integer?
        Public Property OriginatorClientID As Integer?
        Public Property FilterSalesOrderStatusID As Integer?
        Public Property LocationID As Integer?
        Public Property DBSearchText As String
        ''' <summary>
        ''' This flag is a plain Boolean, not nullable. False means no chargeable filter in
        ''' ApplyLinq, and True keeps only rows whose ISCHARGEABLE is True.
        ''' </summary>
        Public Property IsChargeable As Boolean
        Public Property SalesOrderTypeID As Integer?
        Public Property SalesOrderLoadID As Integer?
        Public Property ClientInvoiceGroupID As Integer?
        Public Property ClientInvoiceGroupTypeID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each read builds a new list holding all twelve filters in a fixed order. The nullable
        ''' values are passed to CreateParameter as they stand.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, Me.DeliveryFromDate),
                    ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, Me.DeliveryToDate),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("OriginatorClientID", SqlDbType.Int, ParameterDirection.Input, Me.OriginatorClientID),
                    ParameterHelper.CreateParameter("FilterSalesOrderStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSalesOrderStatusID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                    ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText),
                    ParameterHelper.CreateParameter("IsChargeable", SqlDbType.Bit, ParameterDirection.Input, Me.IsChargeable),
                    ParameterHelper.CreateParameter("SalesOrderTypeID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderTypeID),
                    ParameterHelper.CreateParameter("SalesOrderLoadID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderLoadID),
                    ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceGroupID),
                    ParameterHelper.CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceGroupTypeID)
                }
            End Get
        End Property

        ''' <summary>
        ''' This copies the SQL list, so it always has the same twelve entries.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' A parameterless instance starts with every filter Nothing and IsChargeable False.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The constructor only stores the values. It does no checking, and it leaves the base
        ''' cache fields at their defaults.
        ''' </summary>
        Public Sub New(DeliveryFromDate As Date?, DeliveryToDate As Date?, ConsignmentClientID As Integer?, OriginatorClientID As Integer?, FilterSalesOrderStatusID As Integer?, LocationID As Integer?, DBSearchText As String, IsChargeable As Boolean, SalesOrderTypeID As Integer?, SalesOrderLoadID As Integer?, ClientInvoiceGroupID As Integer?, ClientInvoiceGroupTypeID As Integer?)
            Me.DeliveryFromDate = DeliveryFromDate
            Me.DeliveryToDate = DeliveryToDate
            Me.ConsignmentClientID = ConsignmentClientID
            Me.OriginatorClientID = OriginatorClientID
            Me.FilterSalesOrderStatusID = FilterSalesOrderStatusID
            Me.LocationID = LocationID
            Me.DBSearchText = DBSearchText
            Me.IsChargeable = IsChargeable
            Me.SalesOrderTypeID = SalesOrderTypeID
            Me.SalesOrderLoadID = SalesOrderLoadID
            Me.ClientInvoiceGroupID = ClientInvoiceGroupID
            Me.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
        End Sub

        ''' <summary>
        ''' ApplyLinq derives a new item from this cached one and leaves this item's MasterData
        ''' untouched. For example, with ConsignmentClientID 5, IsChargeable False and the other
        ''' arguments Nothing, only rows whose CONSIGNMENTCLIENTID is 5 are kept.
        ''' </summary>
        Public Function ApplyLinq(ConsignmentClientID As Integer?, OriginatorClientID As Integer?, LocationID As Integer?, IsChargeable As Boolean, SalesOrderTypeID As Integer?, SalesOrderLoadID As Integer?, ClientInvoiceGroupID As Integer?, ClientInvoiceGroupTypeID As Integer?) As CacheItem
            ' The procedure-side filters (the dates, status and search text) are copied unchanged,
            ' because they describe how MasterData was fetched.
            Dim CacheItemInstance As New CacheItem(Me.DeliveryFromDate, Me.DeliveryToDate, Me.ConsignmentClientID, Me.OriginatorClientID, Me.FilterSalesOrderStatusID, Me.LocationID, Me.DBSearchText, Me.IsChargeable, Me.SalesOrderTypeID, Me.SalesOrderLoadID, Me.ClientInvoiceGroupID, Me.ClientInvoiceGroupTypeID)

            ' The eight in-memory filters are replaced by the arguments, so the new item reports
            ' the filters actually applied to its rows.
            CacheItemInstance.ConsignmentClientID = ConsignmentClientID
            CacheItemInstance.OriginatorClientID = OriginatorClientID
            CacheItemInstance.LocationID = LocationID
            CacheItemInstance.IsChargeable = IsChargeable
            CacheItemInstance.SalesOrderTypeID = SalesOrderTypeID
            CacheItemInstance.SalesOrderLoadID = SalesOrderLoadID
            CacheItemInstance.ClientInvoiceGroupID = ClientInvoiceGroupID
            CacheItemInstance.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID

            ' The cache identity and expiry are carried over, so the derived item reports the same
            ' ID and expiry time as its source.
            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            ' This branch is taken whenever LinqParameters has entries. That is the case here,
            ' since LinqParameters mirrors the twelve SQL parameters.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' ToList forces the query to run inside this Try. A deferred query would
                    ' instead throw later, outside the wrapper. When IsChargeable is True, a
                    ' DBNull in ISCHARGEABLE makes Field(Of Boolean) throw. OrElse skips that read
                    ' when the flag is False.
                    filteredRows = (From row In Me.MasterData
                                   Where (If(CacheItemInstance.ConsignmentClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = CacheItemInstance.ConsignmentClientID)) _
                                   AndAlso (If(CacheItemInstance.OriginatorClientID Is Nothing, True, row.Field(Of Integer?)(Fields.ORIGINATORCLIENTID) = CacheItemInstance.OriginatorClientID)) _
                                   AndAlso (If(CacheItemInstance.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = CacheItemInstance.LocationID)) _
                                   AndAlso (Not CacheItemInstance.IsChargeable OrElse row.Field(Of Boolean)(Fields.ISCHARGEABLE)) _
                                   AndAlso (If(CacheItemInstance.SalesOrderTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.SALESORDERTYPEID) = CacheItemInstance.SalesOrderTypeID)) _
                                   AndAlso (If(CacheItemInstance.SalesOrderLoadID Is Nothing, True, row.Field(Of Integer?)(Fields.SALESORDERLOADID) = CacheItemInstance.SalesOrderLoadID)) _
                                   AndAlso (If(CacheItemInstance.ClientInvoiceGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPID) = CacheItemInstance.ClientInvoiceGroupID)) _
                                   AndAlso (If(CacheItemInstance.ClientInvoiceGroupTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPTYPEID) = CacheItemInstance.ClientInvoiceGroupTypeID))
                                   Select row).ToList()
                Catch Ex As Exception
                    ' Any error during filtering, such as a missing column or a cast failure, is
                    ' rethrown with the list name attached. The cause is kept as the inner
                    ' exception.
                    Throw New Exception("Linq filtering exception for SalesOrder_List", Ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so that case is handled separately.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    ' Clone copies the schema without rows, so an empty result still carries the
                    ' columns callers expect.
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the derived item never shares the
                ' cached table.
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace

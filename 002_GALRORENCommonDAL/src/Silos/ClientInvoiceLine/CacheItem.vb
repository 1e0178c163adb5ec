' Holds one set of client invoice line lookup values, turns them into SQL input parameters, and
' narrows an already loaded MasterData table in memory using a new set of those values. ApplyLinq
' builds a new item from the current one and replaces its filter fields with the arguments. It
' then carries over the inherited cache settings and keeps only the rows of the current MasterData
' that match every filter that is set. The result always gets its own table, so the current item's
' MasterData is only read. MasterData, inherited from the base class, needs to be loaded before
' ApplyLinq is called.
Option Explicit On
Option Strict On
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ClientInvoiceLine

''' <summary>
''' Extends the framework cache item with twenty lookup columns for client invoice lines;
''' MasterData, ProcName, CacheItemID and the other settings copied in ApplyLinq come from the base
''' class.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Public Properties "
    ''' <summary>
    ''' In ApplyLinq, a nullable filter left as Nothing matches every row. A set value keeps only
    ''' rows whose column equals it. Rows whose column is DBNull drop out, because the nullable
    ''' comparison yields Nothing, which the Where treats as false.
    ''' </summary>
    Public Property AssetModelID As Integer?
    ''' <summary>
    ''' AssetSerialNo and StockLocationName are matched without regard to case by upper-casing both
    ''' sides, so a filter of ab12 keeps a row holding AB12. A null row value is compared as an
    ''' empty string so that ToUpper has something to work on.
    ''' </summary>
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    Public Property ClientPriceID As Integer?
    Public Property DispatchOrderNo As Integer?
    Public Property HazardGroupID As Integer?
    Public Property InvoiceLineTypeID As Integer?
    ''' <summary>
    ''' ProcessedDate is sent as a SQL parameter but plays no part in the in-memory filter;
    ''' ApplyLinq takes no argument for it and passes the current value through.
    ''' </summary>
    Public Property ProcessedDate As Date?
    Public Property SalesOrderID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property SmartMeterGroupID As Integer?
    Public Property CertificateNo As Integer?
    Public Property DispatchLoadNo As Integer?
    Public Property StockLocationName As String
    Public Property ClientInvoiceID As Integer?
    Public Property HazardousBatteryConsignmentClientID As Integer?
    ''' <summary>
    ''' Unlike the nullable filters, False here means no filter and True keeps only rows whose
    ''' HASCLIENTPRICE column is true; setting both this and HasNoClientPrice requires both columns
    ''' to be true.
    ''' </summary>
    Public Property HasClientPrice As Boolean
    Public Property HasNoClientPrice As Boolean
    Public Property ClientInvoiceGroupID As Integer?

    ''' <summary>
    ''' Builds a new list of twenty input parameters on every read, one per property and in property
    ''' order, so a caller can change the list it gets without affecting later reads; values go to
    ''' ParameterHelper as they stand.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
            DAL.Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
            DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
            DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
            DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
            DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID),
            DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderNo", SqlDbType.Int, ParameterDirection.Input, DispatchOrderNo),
            DAL.Helpers.ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, HazardGroupID),
            DAL.Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID),
            DAL.Helpers.ParameterHelper.CreateParameter("ProcessedDate", SqlDbType.Date, ParameterDirection.Input, ProcessedDate),
            DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
            DAL.Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
            DAL.Helpers.ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, SmartMeterGroupID),
            DAL.Helpers.ParameterHelper.CreateParameter("CertificateNo", SqlDbType.Int, ParameterDirection.Input, CertificateNo),
            DAL.Helpers.ParameterHelper.CreateParameter("DispatchLoadNo", SqlDbType.Int, ParameterDirection.Input, DispatchLoadNo),
            DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, StockLocationName),
            DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID),
            DAL.Helpers.ParameterHelper.CreateParameter("HazardousBatteryConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, HazardousBatteryConsignmentClientID),
            DAL.Helpers.ParameterHelper.CreateParameter("HasClientPrice", SqlDbType.Bit, ParameterDirection.Input, HasClientPrice),
            DAL.Helpers.ParameterHelper.CreateParameter("HasNoClientPrice", SqlDbType.Bit, ParameterDirection.Input, HasNoClientPrice),
            DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID)
                                }
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the parameter objects from a fresh SQLParameters read;
    ''' ApplyLinq uses it only to decide whether the filtering branch runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lst As New List(Of SqlParameter)
            lst.AddRange(SQLParameters)
            Return lst
        End Get
    End Property

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Creates an empty item for callers that set properties one at a time.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Assigns each argument to the property of the same name; Me is required because the
    ''' parameters shadow the properties.
    ''' </summary>
    Public Sub New(ByVal AssetModelID As Integer?,
                   ByVal AssetSerialNo As String,
                   ByVal AssetTypeID As Integer?,
                   ByVal ClientID As Integer?,
                   ByVal ClientPriceID As Integer?,
                   ByVal DispatchOrderNo As Integer?,
                   ByVal HazardGroupID As Integer?,
                   ByVal InvoiceLineTypeID As Integer?,
                   ByVal ProcessedDate As Date?,
                   ByVal SalesOrderID As Integer?,
                   ByVal ServiceContractID As Integer?,
                   ByVal SmartMeterGroupID As Integer?,
                   ByVal CertificateNo As Integer?,
                   ByVal DispatchLoadNo As Integer?,
                   ByVal StockLocationName As String,
                   ByVal ClientInvoiceID As Integer?,
                   ByVal HazardousBatteryConsignmentClientID As Integer?,
                   ByVal HasClientPrice As Boolean,
                   ByVal HasNoClientPrice As Boolean,
                   ByVal ClientInvoiceGroupID As Integer?)

        Me.AssetModelID = AssetModelID
        Me.AssetSerialNo = AssetSerialNo
        Me.AssetTypeID = AssetTypeID
        Me.ClientID = ClientID
        Me.ClientPriceID = ClientPriceID
        Me.DispatchOrderNo = DispatchOrderNo
        Me.HazardGroupID = HazardGroupID
        Me.InvoiceLineTypeID = InvoiceLineTypeID
        Me.ProcessedDate = ProcessedDate
        Me.SalesOrderID = SalesOrderID
        Me.ServiceContractID = ServiceContractID
        Me.SmartMeterGroupID = SmartMeterGroupID
        Me.CertificateNo = CertificateNo
        Me.DispatchLoadNo = DispatchLoadNo
        Me.StockLocationName = StockLocationName
        Me.ClientInvoiceID = ClientInvoiceID
        Me.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
        Me.HasClientPrice = HasClientPrice
        Me.HasNoClientPrice = HasNoClientPrice
        Me.ClientInvoiceGroupID = ClientInvoiceGroupID
    End Sub
#End Region

    ''' <summary>
    ''' Returns a new item filtered in memory from this item's MasterData rather than from the
    ''' database. With ClientID 5, HasClientPrice True and every other argument Nothing or False,
    ''' the result keeps the rows whose CLIENTID is 5 and whose HASCLIENTPRICE is true.
    ''' </summary>
    Public Function ApplyLinq(ByVal AssetModelID As Integer?,
                   ByVal AssetSerialNo As String,
                   ByVal AssetTypeID As Integer?,
                   ByVal ClientID As Integer?,
                   ByVal ClientPriceID As Integer?,
                   ByVal DispatchOrderNo As Integer?,
                   ByVal HazardGroupID As Integer?,
                   ByVal InvoiceLineTypeID As Integer?,
                   ByVal SalesOrderID As Integer?,
                   ByVal ServiceContractID As Integer?,
                   ByVal SmartMeterGroupID As Integer?,
                   ByVal CertificateNo As Integer?,
                   ByVal DispatchLoadNo As Integer?,
                   ByVal StockLocationName As String,
                   ByVal ClientInvoiceID As Integer?,
                   ByVal HazardousBatteryConsignmentClientID As Integer?,
                   ByVal HasClientPrice As Boolean,
                   ByVal HasNoClientPrice As Boolean,
                   ByVal ClientInvoiceGroupID As Integer?) As CacheItem
        ' Seeds the result from this item. ProcessedDate has no parameter here, so it resolves to
        ' Me.ProcessedDate; the other nineteen values are overwritten straight after.
        Dim ret As New CacheItem(Me.AssetModelID,
                   Me.AssetSerialNo,
                   Me.AssetTypeID,
                   Me.ClientID,
                   Me.ClientPriceID,
                   Me.DispatchOrderNo,
                   Me.HazardGroupID,
                   Me.InvoiceLineTypeID,
                    ProcessedDate,
                   Me.SalesOrderID,
                   Me.ServiceContractID,
                   Me.SmartMeterGroupID,
                   Me.CertificateNo,
                   Me.DispatchLoadNo,
                   Me.StockLocationName,
                   Me.ClientInvoiceID,
                   Me.HazardousBatteryConsignmentClientID,
                   Me.HasClientPrice,
                   Me.HasNoClientPrice,
                   Me.ClientInvoiceGroupID)

        ' The arguments replace the seeded values, so the filter below is driven only by what the
        ' caller passed and never by this item's own filter values.
        ret.AssetModelID = AssetModelID
        ret.AssetSerialNo = AssetSerialNo
        ret.AssetTypeID = AssetTypeID
        ret.ClientID = ClientID
        ret.ClientPriceID = ClientPriceID
        ret.DispatchOrderNo = DispatchOrderNo
        ret.HazardGroupID = HazardGroupID
        ret.InvoiceLineTypeID = InvoiceLineTypeID
        ret.SalesOrderID = SalesOrderID
        ret.ServiceContractID = ServiceContractID
        ret.SmartMeterGroupID = SmartMeterGroupID
        ret.CertificateNo = CertificateNo
        ret.DispatchLoadNo = DispatchLoadNo
        ret.StockLocationName = StockLocationName
        ret.ClientInvoiceID = ClientInvoiceID
        ret.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
        ret.HasClientPrice = HasClientPrice
        ret.HasNoClientPrice = HasNoClientPrice
        ret.ClientInvoiceGroupID = ClientInvoiceGroupID

        ' Carries over the inherited settings so the result keeps the same CacheItemID, expiry
        ' values, procedure and root names and IsMaxRows flag as this item.
        ret.CacheItemID = CacheItemID
        ret.CacheExpiryMins = CacheExpiryMins
        ret.ExpiryDateTime = ExpiryDateTime
        ret.ProcName = ProcName
        ret.RootName = RootName
        ret.RootDisplayName = RootDisplayName
        ret.IsMaxRows = IsMaxRows

        ' When a parameter list is present the rows are filtered; otherwise the whole table is
        ' copied. LinqParameters builds a new list on each of the two reads here.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            ' Declared outside the Try so the row count check after it can see the result.
            Dim results As IEnumerable(Of DataRow) = Nothing
            Try
                ' ToList reads the rows here, inside the Try; results is then counted and copied below.
                results = (From row As DataRow In MasterData.AsEnumerable
                           Where (ret.AssetModelID Is Nothing OrElse (row.Field(Of Integer?)(Fields.ASSETMODELID) = ret.AssetModelID)) AndAlso
                                 (ret.AssetSerialNo Is Nothing OrElse (If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = ret.AssetSerialNo.ToUpper)) AndAlso
                                 (ret.AssetTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.ASSETTYPEID) = ret.AssetTypeID)) AndAlso
                                 (ret.ClientID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTID) = ret.ClientID)) AndAlso
                                 (ret.ClientPriceID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTPRICEID) = ret.ClientPriceID)) AndAlso
                                 (ret.DispatchOrderNo Is Nothing OrElse (row.Field(Of Integer?)(Fields.DISPATCHORDERNO) = ret.DispatchOrderNo)) AndAlso
                                 (ret.HazardGroupID Is Nothing OrElse (row.Field(Of Integer?)(Fields.HAZARDGROUPID) = ret.HazardGroupID)) AndAlso
                                 (ret.InvoiceLineTypeID Is Nothing OrElse (row.Field(Of Integer?)(Fields.INVOICELINETYPEID) = ret.InvoiceLineTypeID)) AndAlso
                                 (ret.SalesOrderID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SALESORDERID) = ret.SalesOrderID)) AndAlso
                                 (ret.ServiceContractID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = ret.ServiceContractID)) AndAlso
                                 (ret.SmartMeterGroupID Is Nothing OrElse (row.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = ret.SmartMeterGroupID)) AndAlso
                                 (ret.CertificateNo Is Nothing OrElse (row.Field(Of Integer?)(Fields.CERTIFICATENO) = ret.CertificateNo)) AndAlso
                                 (ret.DispatchLoadNo Is Nothing OrElse (row.Field(Of Integer?)(Fields.DISPATCHLOADNO) = ret.DispatchLoadNo)) AndAlso
                                 (ret.StockLocationName Is Nothing OrElse (If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper = ret.StockLocationName.ToUpper)) AndAlso
                                 (ret.ClientInvoiceID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTINVOICEID) = ret.ClientInvoiceID)) AndAlso
                                 (ret.HazardousBatteryConsignmentClientID Is Nothing OrElse (row.Field(Of Integer?)(Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID) = ret.HazardousBatteryConsignmentClientID)) AndAlso
                                 (Not ret.HasClientPrice OrElse (row.Field(Of Boolean)(Fields.HASCLIENTPRICE) = ret.HasClientPrice)) AndAlso
                                 (Not ret.HasNoClientPrice OrElse (row.Field(Of Boolean)(Fields.HASNOCLIENTPRICE) = ret.HasNoClientPrice)) AndAlso
                                 (ret.ClientInvoiceGroupID Is Nothing OrElse (row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPID) = ret.ClientInvoiceGroupID))
                           Select row).ToList()
            Catch ex As Exception
                ' Wraps any failure in the query, keeping the original as InnerException. One such
                ' failure is Field(Of Boolean) meeting a DBNull in either price flag column.
                Throw New Exception("Linq filtering exception for ClientInvoiceLine", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so the no-match case goes to Clone
            ' instead.
            If results IsNot Nothing AndAlso results.Count > 0 Then
                ' The matching rows are copied into a new table, so later changes to the result do
                ' not reach this item's MasterData.
                ret.MasterData = results.CopyToDataTable
            Else
                ' Clone gives the same columns with no rows, so the caller still receives a
                ' readable, empty table when nothing matched.
                ret.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy keeps the schema and every row, so the result is the unfiltered data in a table
            ' separate from this item's.
            ret.MasterData = Me.MasterData.Copy
        End If

        ' The returned item is independent of this one, which keeps its own values and MasterData
        ' unchanged.
        Return ret

    End Function

End Class

End Namespace

' Holds one cached result of the ClientInvoiceLine_ExportList query together with the filter
' values that produced it, and narrows that cached data in memory. The same twenty filter values
' feed two paths: SQLParameters turns them into stored procedure parameters, and ApplyLinq builds
' a new item whose filters come from its arguments and whose MasterData holds only the matching
' rows of this item's table. The base class supplies MasterData and the cache metadata that
' ApplyLinq carries over, so a filtered item reports the same cache identity and expiry as its
' source. ProcessedDate is sent to the database but is never applied as an in-memory filter.
Imports GALROREN.Common.DAL.Framework
Imports System.Data
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceLine_ExportList
''' <summary>
''' Within ApplyLinq, a nullable or string filter left as Nothing, or a Boolean filter left False,
''' places no constraint on the rows.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Constructors"

    ''' <summary>
    ''' Leaves every filter Nothing or False; properties can be set afterwards, before SQLParameters
    ''' is read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Arguments follow the same order as the parameters in SQLParameters. ProcessedDate is the
    ''' thirteenth argument here but has no slot in ApplyLinq, so positional calls to the two
    ''' methods line up only until InvoiceLineTypeID.
    ''' </summary>
    Public Sub New(AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, CertificateNo As Integer?, ClientID As Integer?, ClientInvoiceID As Integer?, ClientPriceID As Integer?, DispatchLoadNo As Integer?, DispatchOrderNo As Integer?, HazardGroupID As Integer?, HazardousBatteryConsignmentClientID As Integer?, InvoiceLineTypeID As Integer?, ProcessedDate As DateTime?, SalesOrderID As Integer?, ServiceContractID As Integer?, SmartMeterGroupID As Integer?, StockLocationName As String, HasClientPrice As Boolean, HasNoClientPrice As Boolean, ClientInvoiceGroupID As Integer?)
        MyBase.New()
        Me.AssetModelID = AssetModelID
        Me.AssetSerialNo = AssetSerialNo
        Me.AssetTypeID = AssetTypeID
        Me.CertificateNo = CertificateNo
        Me.ClientID = ClientID
        Me.ClientInvoiceID = ClientInvoiceID
        Me.ClientPriceID = ClientPriceID
        Me.DispatchLoadNo = DispatchLoadNo
        Me.DispatchOrderNo = DispatchOrderNo
        Me.HazardGroupID = HazardGroupID
        Me.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
        Me.InvoiceLineTypeID = InvoiceLineTypeID
        Me.ProcessedDate = ProcessedDate
        Me.SalesOrderID = SalesOrderID
        Me.ServiceContractID = ServiceContractID
        Me.SmartMeterGroupID = SmartMeterGroupID
        Me.StockLocationName = StockLocationName
        Me.HasClientPrice = HasClientPrice
        Me.HasNoClientPrice = HasNoClientPrice
        Me.ClientInvoiceGroupID = ClientInvoiceGroupID
    End Sub


    ''' <summary>
    ''' Every argument is assigned to the new item unconditionally, so passing Nothing or False
    ''' clears that filter even if this item had it set. For example, calling with ClientID 7,
    ''' AssetSerialNo "ab12" and everything else Nothing or False keeps only the rows whose ClientID
    ''' is 7 and whose serial is "AB12" in any letter case.
    ''' </summary>
    Public Function ApplyLinq(AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, CertificateNo As Integer?, ClientID As Integer?, ClientInvoiceID As Integer?, ClientPriceID As Integer?, DispatchLoadNo As Integer?, DispatchOrderNo As Integer?, HazardGroupID As Integer?, HazardousBatteryConsignmentClientID As Integer?, InvoiceLineTypeID As Integer?, SalesOrderID As Integer?, ServiceContractID As Integer?, SmartMeterGroupID As Integer?, StockLocationName As String, HasClientPrice As Boolean, HasNoClientPrice As Boolean, ClientInvoiceGroupID As Integer?) As CacheItem

        ' Starting from a copy of this item keeps ProcessedDate, which has no argument; every
        ' other filter is overwritten just below.
        Dim retCacheItem As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.CertificateNo, Me.ClientID, Me.ClientInvoiceID, Me.ClientPriceID, Me.DispatchLoadNo, Me.DispatchOrderNo, Me.HazardGroupID, Me.HazardousBatteryConsignmentClientID, Me.InvoiceLineTypeID, ProcessedDate, Me.SalesOrderID, Me.ServiceContractID, Me.SmartMeterGroupID, Me.StockLocationName, Me.HasClientPrice, Me.HasNoClientPrice, Me.ClientInvoiceGroupID)

        retCacheItem.AssetModelID = AssetModelID
        retCacheItem.AssetSerialNo = AssetSerialNo
        retCacheItem.AssetTypeID = AssetTypeID
        retCacheItem.CertificateNo = CertificateNo
        retCacheItem.ClientID = ClientID
        retCacheItem.ClientInvoiceID = ClientInvoiceID
        retCacheItem.ClientPriceID = ClientPriceID
        retCacheItem.DispatchLoadNo = DispatchLoadNo
        retCacheItem.DispatchOrderNo = DispatchOrderNo
        retCacheItem.HazardGroupID = HazardGroupID
        retCacheItem.HazardousBatteryConsignmentClientID = HazardousBatteryConsignmentClientID
        retCacheItem.InvoiceLineTypeID = InvoiceLineTypeID
        retCacheItem.SalesOrderID = SalesOrderID
        retCacheItem.ServiceContractID = ServiceContractID
        retCacheItem.SmartMeterGroupID = SmartMeterGroupID
        retCacheItem.StockLocationName = StockLocationName
        retCacheItem.HasClientPrice = HasClientPrice
        retCacheItem.HasNoClientPrice = HasNoClientPrice
        retCacheItem.ClientInvoiceGroupID = ClientInvoiceGroupID

        ' Carrying the cache metadata across ties the filtered item to the same cache entry,
        ' procedure name, expiry and IsMaxRows flag as its source.
        retCacheItem.CacheItemID = Me.CacheItemID
        retCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        retCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        retCacheItem.ProcName = Me.ProcName
        retCacheItem.RootName = Me.RootName
        retCacheItem.RootDisplayName = Me.RootDisplayName
        retCacheItem.IsMaxRows = Me.IsMaxRows
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Dim newDataRows As IEnumerable(Of DataRow)
            ' Any failure while rows are evaluated, such as a missing column or a DBNull read as a
            ' non-nullable Boolean, is rethrown from the Catch with the query name attached.
            Try
                ' For integer filters, a set value must equal the row's column; a DBNull column
                ' makes the comparison Nothing, which Where treats as false, so that row is
                ' dropped. String filters compare upper-cased text, with a null column read as "",
                ' so a filter of "" also matches null values. A Boolean filter constrains rows
                ' only when it is True, and then the column must be True.
                newDataRows = (From row In Me.MasterData Where (retCacheItem.AssetModelID Is Nothing OrElse (retCacheItem.AssetModelID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = retCacheItem.AssetModelID)) AndAlso (retCacheItem.AssetSerialNo Is Nothing OrElse (retCacheItem.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper() = retCacheItem.AssetSerialNo.ToUpper())) AndAlso (retCacheItem.AssetTypeID Is Nothing OrElse (retCacheItem.AssetTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = retCacheItem.AssetTypeID)) AndAlso (retCacheItem.CertificateNo Is Nothing OrElse (retCacheItem.CertificateNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CERTIFICATENO) = retCacheItem.CertificateNo)) AndAlso (retCacheItem.ClientID Is Nothing OrElse (retCacheItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = retCacheItem.ClientID)) AndAlso (retCacheItem.ClientInvoiceID Is Nothing OrElse (retCacheItem.ClientInvoiceID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTINVOICEID) = retCacheItem.ClientInvoiceID)) AndAlso (retCacheItem.ClientPriceID Is Nothing OrElse (retCacheItem.ClientPriceID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTPRICEID) = retCacheItem.ClientPriceID)) AndAlso (retCacheItem.DispatchLoadNo Is Nothing OrElse (retCacheItem.DispatchLoadNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHLOADNO) = retCacheItem.DispatchLoadNo)) AndAlso (retCacheItem.DispatchOrderNo Is Nothing OrElse (retCacheItem.DispatchOrderNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHORDERNO) = retCacheItem.DispatchOrderNo)) AndAlso (retCacheItem.HazardGroupID Is Nothing OrElse (retCacheItem.HazardGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.HAZARDGROUPID) = retCacheItem.HazardGroupID)) AndAlso (retCacheItem.HazardousBatteryConsignmentClientID Is Nothing OrElse (retCacheItem.HazardousBatteryConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.HAZARDOUSBATTERYCONSIGNMENTCLIENTID) = retCacheItem.HazardousBatteryConsignmentClientID)) AndAlso (retCacheItem.InvoiceLineTypeID Is Nothing OrElse (retCacheItem.InvoiceLineTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.INVOICELINETYPEID) = retCacheItem.InvoiceLineTypeID)) AndAlso (retCacheItem.SalesOrderID Is Nothing OrElse (retCacheItem.SalesOrderID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERID) = retCacheItem.SalesOrderID)) AndAlso (retCacheItem.ServiceContractID Is Nothing OrElse (retCacheItem.ServiceContractID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = retCacheItem.ServiceContractID)) AndAlso (retCacheItem.SmartMeterGroupID Is Nothing OrElse (retCacheItem.SmartMeterGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SMARTMETERGROUPID) = retCacheItem.SmartMeterGroupID)) AndAlso (retCacheItem.StockLocationName Is Nothing OrElse (retCacheItem.StockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKLOCATIONNAME), "").ToUpper() = retCacheItem.StockLocationName.ToUpper())) AndAlso (Not retCacheItem.HasClientPrice OrElse (retCacheItem.HasClientPrice AndAlso row.Field(Of Boolean)(Fields.HASCLIENTPRICE))) AndAlso (Not retCacheItem.HasNoClientPrice OrElse (retCacheItem.HasNoClientPrice AndAlso row.Field(Of Boolean)(Fields.HASNOCLIENTPRICE))) AndAlso (retCacheItem.ClientInvoiceGroupID Is Nothing OrElse (retCacheItem.ClientInvoiceGroupID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPID) = retCacheItem.ClientInvoiceGroupID)) Select row).ToList()
            Catch ex As Exception
                ' The original error is kept as the InnerException.
                Throw New Exception("Linq filtering exception for ClientInvoiceLine_ExportList", ex)
            End Try
            ' Each row was tested inside the Try, so Count and CopyToDataTable read the list.
            ' CopyToDataTable throws on an empty sequence,
            ' which is why the count is checked first.
            If Not newDataRows Is Nothing AndAlso newDataRows.Count > 0 Then
                ' Builds a new table with the source's columns and copies of the matching rows, so
                ' later edits to the result leave this item's MasterData unchanged.
                retCacheItem.MasterData = newDataRows.CopyToDataTable()
            Else
                ' Clone copies the columns and constraints but no rows, so callers still see the
                ' schema when nothing matched.
                retCacheItem.MasterData = Me.MasterData.Clone                'no rows
            End If
        Else
            ' Copy brings across both the schema and every row as a separate table.
            retCacheItem.MasterData = Me.MasterData.Copy                    'copy all
        End If

        ' This item and its MasterData are left as they were; the caller receives a separate item.
        Return retCacheItem

    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Each nullable filter below means "any value" when it is Nothing, both in ApplyLinq and in
    ''' how it is handed to the database.
    ''' </summary>
    Public Property AssetModelID As Integer?
    Public Property AssetSerialNo As String
    Public Property AssetTypeID As Integer?
    Public Property CertificateNo As Integer?
    Public Property ClientID As Integer?
    Public Property ClientInvoiceID As Integer?
    Public Property ClientPriceID As Integer?
    Public Property DispatchLoadNo As Integer?
    Public Property DispatchOrderNo As Integer?
    Public Property HazardGroupID As Integer?
    Public Property HazardousBatteryConsignmentClientID As Integer?
    Public Property InvoiceLineTypeID As Integer?
    ''' <summary>
    ''' Used only in SQLParameters as a SQL Date; ApplyLinq passes it through unchanged.
    ''' </summary>
    Public Property ProcessedDate As DateTime?
    Public Property SalesOrderID As Integer?
    Public Property ServiceContractID As Integer?
    Public Property SmartMeterGroupID As Integer?
    Public Property StockLocationName As String
    ''' <summary>
    ''' HasClientPrice and HasNoClientPrice are tested independently, so setting both to True
    ''' requires a row to have both columns True.
    ''' </summary>
    Public Property HasClientPrice As Boolean
    Public Property HasNoClientPrice As Boolean
    Public Property ClientInvoiceGroupID As Integer?

    ''' <summary>
    ''' Each read builds a fresh list of twenty input parameters in property order, named without an
    ''' @ prefix. The two Boolean flags are always sent as a value, while the other filters may be
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From { _
                            ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID), _
                            ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo), _
                            ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID), _
                            ParameterHelper.CreateParameter("CertificateNo", SqlDbType.Int, ParameterDirection.Input, Me.CertificateNo), _
                            ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID), _
                            ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceID), _
                            ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, Me.ClientPriceID), _
                            ParameterHelper.CreateParameter("DispatchLoadNo", SqlDbType.Int, ParameterDirection.Input, Me.DispatchLoadNo), _
                            ParameterHelper.CreateParameter("DispatchOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.DispatchOrderNo), _
                            ParameterHelper.CreateParameter("HazardGroupID", SqlDbType.Int, ParameterDirection.Input, Me.HazardGroupID), _
                            ParameterHelper.CreateParameter("HazardousBatteryConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.HazardousBatteryConsignmentClientID), _
                            ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, Me.InvoiceLineTypeID), _
                            ParameterHelper.CreateParameter("ProcessedDate", SqlDbType.Date, ParameterDirection.Input, Me.ProcessedDate), _
                            ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID), _
                            ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceContractID), _
                            ParameterHelper.CreateParameter("SmartMeterGroupID", SqlDbType.Int, ParameterDirection.Input, Me.SmartMeterGroupID), _
                            ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockLocationName), _
                            ParameterHelper.CreateParameter("HasClientPrice", SqlDbType.Bit, ParameterDirection.Input, Me.HasClientPrice), _
                            ParameterHelper.CreateParameter("HasNoClientPrice", SqlDbType.Bit, ParameterDirection.Input, Me.HasNoClientPrice), _
                            ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceGroupID)}
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the parameters from SQLParameters; ApplyLinq checks its
    ''' count before deciding whether to filter or to copy every row.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim tmpParams As New List(Of SqlParameter)
            tmpParams.AddRange(SQLParameters)
            Return tmpParams
        End Get
    End Property

#End Region

#Region "Methods"

#End Region

End Class

End Namespace

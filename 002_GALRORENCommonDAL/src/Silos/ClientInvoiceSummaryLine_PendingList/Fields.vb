Namespace Silos.ClientInvoiceSummaryLine_PendingList
    ''' <summary>
    ''' Column names of the ClientInvoiceSummaryLine_PendingList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        ''' <summary>
        ''' ApplyLinq reads this column and the four other filter columns
        ''' (HAZARDOUSBATTERYCONSIGNMENTCLIENTID, INVOICELINETYPEID, CLIENTINVOICEGROUPID and
        ''' SALESORDERID) as nullable Integers.
        ''' </summary>
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        ''' <summary>
        ''' This column is never filtered in memory; only the SQL parameter narrows the rows by
        ''' client.
        ''' </summary>
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTINVOICEGROUPID As String = "CLIENTINVOICEGROUPID"
        Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
        Public CLIENTINVOICELINESTATUSNAME As String = "CLIENTINVOICELINESTATUSNAME"
        Public CLIENTNAME As String = "CLIENTNAME"
        ''' <summary>
        ''' ApplyLinq compares this column with HazardousBatteryConsignmentClientID, not with the
        ''' ClientID filter.
        ''' </summary>
        Public HAZARDOUSBATTERYCONSIGNMENTCLIENTID As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTID"
        Public HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME"
        Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
        Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
        Public ITEMQTY As String = "ITEMQTY"
        ''' <summary>
        ''' A DBNull here never matches a SalesOrderID filter that is set in ApplyLinq.
        ''' </summary>
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace

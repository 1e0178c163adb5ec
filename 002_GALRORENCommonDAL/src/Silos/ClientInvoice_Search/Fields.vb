' Names the result columns of the ClientInvoice_Search silo so that code can refer to row fields
' without literal strings.
Namespace Silos.ClientInvoice_Search

  Public Module Fields

    ''' <summary>
    ''' CLIENTID and CLIENTINVOICEID are the columns ApplyLinq filters on. They must match the
    ''' column names the procedure returns, or filtering fails.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
    Public CLIENTINVOICEGROUPTYPENAME As String = "CLIENTINVOICEGROUPTYPENAME"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
    Public INVOICESTATUSNAME As String = "INVOICESTATUSNAME"
    Public INVOICETYPENAME As String = "INVOICETYPENAME"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public INVOICEREF As String = "INVOICEREF"

  End Module

End Namespace

' Holds the column names of the rows returned by usp_GetClientInvoice_Web, and each value is the
' same as its member name. These names are used with DataRow.Field to read columns from the cached
' MasterData table. CacheItem.ApplyLinq reads CLIENTID to apply the web user's row security.
Namespace Silos.ClientInvoice_Web
''' <summary>
''' The members are public fields rather than constants, so assigning one changes the column name
''' for every reader of this module.
''' </summary>
Public Module Fields
    Public APPROVALMETHODNAME As String = "APPROVALMETHODNAME"
    Public APPROVALNOTES As String = "APPROVALNOTES"
    ''' <summary>
    ''' A nullable integer column. Rows where it is null pass the web user filter in ApplyLinq
    ''' whatever the user's client list holds.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
    Public CLIENTINVOICEGROUPTYPENAME As String = "CLIENTINVOICEGROUPTYPENAME"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTINVOICEQUERYCOUNT As String = "CLIENTINVOICEQUERYCOUNT"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTPOREF As String = "CLIENTPOREF"
    Public CLIENTVISIBLECLIENTINVOICEFILECOUNT As String = "CLIENTVISIBLECLIENTINVOICEFILECOUNT"
    Public FROMDATE As String = "FROMDATE"
    Public FULLADDRESS As String = "FULLADDRESS"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public INVOICEDUEDATE As String = "INVOICEDUEDATE"
    Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
    Public INVOICEREF As String = "INVOICEREF"
    Public INVOICESENTTEXT As String = "INVOICESENTTEXT"
    Public INVOICESTATUSNAME As String = "INVOICESTATUSNAME"
    Public INVOICETYPENAME As String = "INVOICETYPENAME"
    Public ISACCRUETOACTIVITYDATES As String = "ISACCRUETOACTIVITYDATES"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public ISINVOICECONFIRMED As String = "ISINVOICECONFIRMED"
    Public ISSTATEMENTCONFIRMEDPENDINGFILE As String = "ISSTATEMENTCONFIRMEDPENDINGFILE"
    Public ISSTATEMENTOPENQUERY As String = "ISSTATEMENTOPENQUERY"
    Public ISSTATEMENTPENDING As String = "ISSTATEMENTPENDING"
    Public ISSTATEMENTPENDINGMISSINGPRICES As String = "ISSTATEMENTPENDINGMISSINGPRICES"
    Public SAGEINVOICENO As String = "SAGEINVOICENO"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STATEMENTAPPROVEDCONTACTNAME As String = "STATEMENTAPPROVEDCONTACTNAME"
    Public STATEMENTAPPROVEDTEXT As String = "STATEMENTAPPROVEDTEXT"
    Public STATEMENTCONFIRMEDTEXT As String = "STATEMENTCONFIRMEDTEXT"
    Public STATEMENTDATE As String = "STATEMENTDATE"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public TODATE As String = "TODATE"
    Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
    Public TOTALPRICEINCVAT As String = "TOTALPRICEINCVAT"
    Public TOTALPRICEVAT As String = "TOTALPRICEVAT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public VATRATE As String = "VATRATE"
End Module
End Namespace

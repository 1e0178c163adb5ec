' Supplies the column names of the client-invoice list result table as module-level strings, so
' code such as ClientInvoice_List.CacheItem.ApplyLinq reads row values by name instead of by
' literal; each value equals its field name. These are public fields rather than constants, so
' assigning one changes the name that every user looks up.
Namespace Silos.ClientInvoice_List
  Public Module Fields

    ''' <summary>
    ''' ApplyLinq reads this and the other ID columns it filters on as Integer?, so the table must
    ''' hold them as integers or nulls.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEGROUPID As String = "CLIENTINVOICEGROUPID"
    Public CLIENTINVOICEGROUPTYPEID As String = "CLIENTINVOICEGROUPTYPEID"
    Public CLIENTINVOICEGROUPTYPENAME As String = "CLIENTINVOICEGROUPTYPENAME"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public FROMDATE As String = "FROMDATE"
    Public INVOICEDATE As String = "INVOICEDATE"
    Public INVOICEFREQUENCYNAME As String = "INVOICEFREQUENCYNAME"
    Public INVOICESTATUSNAME As String = "INVOICESTATUSNAME"
    Public INVOICETYPEID As String = "INVOICETYPEID"
    Public INVOICETYPENAME As String = "INVOICETYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public STATEMENTDATE As String = "STATEMENTDATE"
    Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
    Public TODATE As String = "TODATE"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public CLIENTINVOICEGROUPNAME As String = "CLIENTINVOICEGROUPNAME"
    ''' <summary>
    ''' ApplyLinq reads this column as a String and compares it case-insensitively with the
    ''' InvoiceRef filter.
    ''' </summary>
    Public INVOICEREF As String = "INVOICEREF"
    Public HASASSETACTIVITY As String = "HASASSETACTIVITY"
    Public HASASSETSTORAGE As String = "HASASSETSTORAGE"
    Public HASCOSTPLUSTRANSPORT As String = "HASCOSTPLUSTRANSPORT"
    Public HASMONTHLYFEE As String = "HASMONTHLYFEE"
    Public HASPALLETSTORAGE As String = "HASPALLETSTORAGE"
    Public ACCOUNTMANAGEREMAILADDRESS As String = "ACCOUNTMANAGEREMAILADDRESS"
    Public ACCOUNTMANAGERUSERDISPLAYNAME As String = "ACCOUNTMANAGERUSERDISPLAYNAME"
    Public HASTONNEDESTROYED As String = "HASTONNEDESTROYED"
    Public FILTERINVOICESTATUSID As String = "FILTERINVOICESTATUSID"
    Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
    Public ISEMAILINVOICE As String = "ISEMAILINVOICE"

  End Module
End Namespace

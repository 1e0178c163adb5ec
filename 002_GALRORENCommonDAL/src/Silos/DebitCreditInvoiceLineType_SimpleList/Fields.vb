' Column names of the simple-list result; ApplyLinq reads the ID and both flag columns through
' them.
Namespace Silos.DebitCreditInvoiceLineType_SimpleList
Public Module Fields
Public DEBITCREDITINVOICELINETYPEID As String = "DEBITCREDITINVOICELINETYPEID"
Public ISCREDIT As String = "ISCREDIT"
Public ISDEBIT As String = "ISDEBIT"
Public LINETYPENAME As String = "LINETYPENAME"
Public ISNCRREFREQ As String = "ISNCRREFREQ"
End Module
End Namespace

' Public string values naming the columns of the list result set, used to read fields of
' MasterData rows by name.
Namespace Silos.DebitCreditInvoiceLineType_List
Public Module Fields
Public DEBITCREDITINVOICELINETYPEID As String = "DEBITCREDITINVOICELINETYPEID"
Public INVOICETYPEID As String = "INVOICETYPEID"
Public INVOICETYPENAME As String = "INVOICETYPENAME"
Public ISNCRREFREQ As String = "ISNCRREFREQ"
Public LASTUPDATEDBYUSERINITALS As String = "LASTUPDATEDBYUSERINITALS"
Public LINETYPENAME As String = "LINETYPENAME"
Public SORTORDER As String = "SORTORDER"
Public NOMINALCODE As String = "NOMINALCODE"
Public LASTUPDATEDDATETIME As String = "LASTUPDATEDDATETIME"
End Module
End Namespace

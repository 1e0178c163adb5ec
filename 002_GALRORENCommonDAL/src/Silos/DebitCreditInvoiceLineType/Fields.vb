' Holds five upper-case name strings, each equal to its own name, matching the values Save passes.
Namespace Silos.DebitCreditInvoiceLineType

  Public Module Fields

    Public DEBITCREDITINVOICELINETYPEID As String = "DEBITCREDITINVOICELINETYPEID"
    Public INVOICETYPEID As String = "INVOICETYPEID"
    Public ISNCRREFREQ As String = "ISNCRREFREQ"
    Public LINETYPENAME As String = "LINETYPENAME"
    Public NOMINALCODEID As String = "NOMINALCODEID"

  End Module

End Namespace

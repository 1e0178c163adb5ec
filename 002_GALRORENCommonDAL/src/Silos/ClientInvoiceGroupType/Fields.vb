' Holds column-name constants for client invoice group type records, and each string's value
' matches its own name.
Namespace Silos.ClientInvoiceGroupType
  Public Module Fields
    Public CLIENTINVOICEGROUPTYPEID As String = "CLIENTINVOICEGROUPTYPEID"
    Public CLIENTINVOICEGROUPTYPENAME As String = "CLIENTINVOICEGROUPTYPENAME"

    Public ISINVOICEGROUP As String = "ISINVOICEGROUP"
    Public ISUSEROPTION As String = "ISUSEROPTION"
  End Module
End Namespace

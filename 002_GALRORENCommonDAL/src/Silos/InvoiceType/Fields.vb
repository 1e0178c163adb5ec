Namespace Silos.InvoiceType
''' <summary>
''' Column names in the usp_GetInvoiceType result. ISDEBITORCREDIT and ISNOTDEBITORCREDIT drive
''' ApplyLinq's row filter.
''' </summary>
Public Module Fields
  Public INVOICETYPEID As String = "INVOICETYPEID"
  Public INVOICETYPENAME As String = "INVOICETYPENAME"
  Public ISCREDIT As String = "ISCREDIT"
  Public ISDEBITORCREDIT As String = "ISDEBITORCREDIT"
  Public ISNOTDEBITORCREDIT As String = "ISNOTDEBITORCREDIT"
End Module
End Namespace

' Declares an empty class with no members for this silo.
Namespace Silos.DebitCreditInvoiceLineType_List
Public Class CacheExpiry

End Class
End Namespace

' Declares an empty public class in the invoice-type namespace, holding no members or behavior.
Namespace Silos.InvoiceType
Public Class CacheExpiry
End Class
End Namespace

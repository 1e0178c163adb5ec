Namespace Silos.InvoiceLineType_SimpleList
''' <summary>
''' Declares no members, so it holds no state or behaviour.
''' </summary>
Public Class CacheExpiry
End Class
End Namespace

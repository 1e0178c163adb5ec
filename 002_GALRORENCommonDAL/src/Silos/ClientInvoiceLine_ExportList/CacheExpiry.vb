Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces

Namespace Silos.ClientInvoiceLine_ExportList

  ''' <summary>
  ''' Declares a class with no members, so it holds no state or behavior.
  ''' </summary>
  Public Class CacheExpiry

  End Class

End Namespace

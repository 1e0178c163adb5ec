Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLine_ProcessingDestructionList
''' <summary>
''' Declares an empty public class with no fields, methods or behaviour yet.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace

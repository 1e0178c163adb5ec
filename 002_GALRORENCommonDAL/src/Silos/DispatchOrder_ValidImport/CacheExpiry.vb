Namespace Silos.DispatchOrder_ValidImport

''' <summary>
''' Has no members, so it offers only its type name and the implicit default constructor.
''' </summary>
Public Class CacheExpiry

End Class

End Namespace

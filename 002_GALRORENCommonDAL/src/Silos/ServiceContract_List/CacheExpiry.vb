' Declares an empty class in this namespace, with no members or state.
Namespace Silos.ServiceContract_List
Public Class CacheExpiry
End Class
End Namespace

' Declares an empty class with no members in the Permissions namespace.
Namespace Silos.Permissions
Public Class CacheExpiry

End Class
End Namespace

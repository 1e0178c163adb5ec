' Declares CacheExpiry for the ApprovalMethod silo; the class has no members.
Namespace Silos.ApprovalMethod
Public Class CacheExpiry

End Class
End Namespace

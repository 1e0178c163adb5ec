' Declares CacheExpiry with no members, so it holds no state or behaviour.
Namespace Silos.FailureCategory_List
Public Class CacheExpiry
End Class
End Namespace

' Cache-expiry class for dispatch load statuses; it declares no members.
Namespace Silos.DispatchLoadStatus
Public Class CacheExpiry

End Class
End Namespace

' An empty class in this namespace that declares no members.
Namespace Silos.DispatchApprovedStatus
    Public Class CacheExpiry

    End Class

End Namespace

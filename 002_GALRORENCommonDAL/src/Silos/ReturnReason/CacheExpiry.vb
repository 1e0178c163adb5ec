Namespace Silos.ReturnReason
Partial Public Class CacheExpiry

End Class
End Namespace

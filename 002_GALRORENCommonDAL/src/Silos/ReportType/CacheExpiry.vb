' Declares an empty CacheExpiry class in the ReportType namespace.
Namespace Silos.ReportType
Public Class CacheExpiry

End Class
End Namespace

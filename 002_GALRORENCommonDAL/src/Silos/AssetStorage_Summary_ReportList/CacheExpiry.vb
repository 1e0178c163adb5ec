' Declares an empty CacheExpiry class with no members or behaviour yet.
Namespace Silos.AssetStorage_Summary_ReportList
Public Class CacheExpiry

End Class
End Namespace

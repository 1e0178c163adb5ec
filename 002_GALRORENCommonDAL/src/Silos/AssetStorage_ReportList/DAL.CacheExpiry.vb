' Declares a CacheExpiry class with no members in this namespace.
Namespace Silos.AssetStorage_ReportList

  Public Class CacheExpiry

  End Class

End Namespace

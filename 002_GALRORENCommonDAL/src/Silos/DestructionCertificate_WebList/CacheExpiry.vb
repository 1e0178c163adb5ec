' Declares the CacheExpiry class, which has no members.
Namespace Silos.DestructionCertificate_WebList
Public Class CacheExpiry


End Class

End Namespace

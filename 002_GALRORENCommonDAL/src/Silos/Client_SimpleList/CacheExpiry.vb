' Declares the CacheExpiry class for this silo; it has no members.
Namespace Silos.Client_SimpleList
Public Class CacheExpiry

End Class
End Namespace

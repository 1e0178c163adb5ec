' Declares an empty class, so ServerEdition has no related caches to clear.
Namespace Silos.ServerEdition
   Public Class CacheExpiry

   End Class
End Namespace

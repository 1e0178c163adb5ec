' Declares an empty CacheExpiry class for the simple-list silo.
Namespace Silos.DispatchOrder_SimpleList
Public Class CacheExpiry
  
End Class
End Namespace

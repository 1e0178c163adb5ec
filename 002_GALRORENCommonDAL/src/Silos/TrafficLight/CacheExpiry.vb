' Declares the TrafficLight cache-expiry class, which has no members.
Namespace Silos.TrafficLight
Public Class CacheExpiry

End Class
End Namespace

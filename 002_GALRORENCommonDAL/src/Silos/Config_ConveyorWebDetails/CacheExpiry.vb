' Declares an empty class with no members or behaviour.
Namespace Silos.Config_ConveyorWebDetails
Public Class CacheExpiry

End Class
End Namespace

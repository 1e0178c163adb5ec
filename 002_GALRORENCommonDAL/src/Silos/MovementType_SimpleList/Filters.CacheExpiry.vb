' Declares an empty CacheExpiry class with no members.
Namespace Silos.MovementType_SimpleList
Public Class CacheExpiry
End Class
End Namespace

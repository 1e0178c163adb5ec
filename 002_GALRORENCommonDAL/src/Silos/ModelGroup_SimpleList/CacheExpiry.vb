' Declares an empty CacheExpiry class with no members or behavior.
Namespace Silos.ModelGroup_SimpleList
Public Class CacheExpiry

End Class
End Namespace

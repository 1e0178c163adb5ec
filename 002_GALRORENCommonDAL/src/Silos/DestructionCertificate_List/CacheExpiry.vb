' Declares a class with no members, state or behaviour.
Namespace Silos.DestructionCertificate_List
Public Class CacheExpiry

End Class
End Namespace

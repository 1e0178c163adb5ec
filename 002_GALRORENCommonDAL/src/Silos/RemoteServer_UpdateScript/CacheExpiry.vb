' Declares an empty class that has no members or behaviour.
Namespace Silos.RemoteServer_UpdateScript
Public Class CacheExpiry

End Class
End Namespace

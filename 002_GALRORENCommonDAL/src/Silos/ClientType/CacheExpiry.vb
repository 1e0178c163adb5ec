' Declares an empty public class in the ClientType namespace.
Namespace Silos.ClientType
Public Class CacheExpiry

End Class
End Namespace

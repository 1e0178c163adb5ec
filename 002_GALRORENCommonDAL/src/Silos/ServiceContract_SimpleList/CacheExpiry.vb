' Declares a public class with no members and no behaviour.
Namespace Silos.ServiceContract_SimpleList
    Public Class CacheExpiry

    End Class
End Namespace

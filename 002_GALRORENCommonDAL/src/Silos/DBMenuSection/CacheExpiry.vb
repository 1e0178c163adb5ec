' Declares CacheExpiry as an empty public class with no members.
Namespace Silos.DBMenuSection

Public Class CacheExpiry

End Class
End Namespace

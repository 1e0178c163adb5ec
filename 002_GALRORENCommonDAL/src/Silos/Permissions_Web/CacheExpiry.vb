Namespace Silos.Permissions_Web
''' <summary>
''' Declares an empty class in the Silos.Permissions_Web namespace, holding no members or behavior.
''' </summary>
Public Class CacheExpiry

End Class
End Namespace

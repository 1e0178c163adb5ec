' Declares an empty CacheExpiry class in the Movement_List namespace.
Namespace Silos.Movement_List
Public Class CacheExpiry
End Class
End Namespace

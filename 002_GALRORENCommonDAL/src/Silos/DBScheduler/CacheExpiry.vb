' Declares the scheduler silo's CacheExpiry class, which defines no members.
Namespace Silos.DBScheduler
Public Class CacheExpiry


End Class
End Namespace

' Declares an empty class with no members in this silo.
Namespace Silos.DBUserRole_MissingSQLRole

    Public Class CacheExpiry

    End Class

End Namespace

' Declares an empty CacheExpiry class in the DBSchedule namespace, with no members.
Namespace Silos.DBSchedule
  Public Class CacheExpiry
  End Class
End Namespace

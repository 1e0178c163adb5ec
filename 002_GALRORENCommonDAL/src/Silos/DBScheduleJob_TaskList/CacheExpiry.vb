' Declares the task-list silo's CacheExpiry class, which defines no members.
Namespace Silos.DBScheduleJob_TaskList
Public Class CacheExpiry

End Class
End Namespace

' Holds column-name strings for DBScheduler rows, one per column; each string is the same as the
' name of the field that holds it.
Namespace Silos.DBScheduler

  Public Module Fields
    Public DATABASEID As String = "DATABASEID"
    Public DATABASENAME As String = "DATABASENAME"
    Public DATABASESERVERNAME As String = "DATABASESERVERNAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
  End Module
End Namespace

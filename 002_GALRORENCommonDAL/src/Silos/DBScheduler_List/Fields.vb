' Holds column-name strings for rows from the DBScheduler_List Get(); they repeat the six names in
' DBScheduler's Fields, but each module keeps its own copy.
Namespace Silos.DBScheduler_List

  Public Module Fields
    Public DATABASEID As String = "DATABASEID"
    Public DATABASENAME As String = "DATABASENAME"
    Public DATABASESERVERNAME As String = "DATABASESERVERNAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
  End Module
End Namespace

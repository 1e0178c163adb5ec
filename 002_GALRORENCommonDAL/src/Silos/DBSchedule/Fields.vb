' Holds column-name strings for DBSchedule rows; ApplyLinq filters the cached table on the
' SCHEDULEID and SCHEDULERID columns.
Namespace Silos.DBSchedule

  Public Module Fields
    Public ISCANCELONERROR As String = "ISCANCELONERROR"
    Public MASTERSCHEDULEID As String = "MASTERSCHEDULEID"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
  End Module
End Namespace

' Column-name strings for the task-list result set, used to read DataRow fields in the cache
' filter.
Namespace Silos.DBScheduleJob_TaskList
Public Module Fields
    Public ISCANCELONERROR As String = "ISCANCELONERROR"
    Public ISIMMEDIATE As String = "ISIMMEDIATE"
    Public JOBID As String = "JOBID"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    ''' <summary>
    ''' Name of the nullable integer column that ApplyLinq filters on.
    ''' </summary>
    Public SCHEDULERID As String = "SCHEDULERID"
    Public JOBDEFID As String = "JOBDEFID"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
End Module
End Namespace

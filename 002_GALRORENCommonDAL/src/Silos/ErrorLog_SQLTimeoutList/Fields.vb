' Five public string fields, each set to text equal to its own name, for use in place of literals.
Namespace Silos.ErrorLog_SQLTimeoutList
Public Module Fields
    Public EVENTNAME As String = "EVENTNAME"
    Public FROMDATETIME As String = "FROMDATETIME"
    Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
    Public TIMEOUTCOUNT As String = "TIMEOUTCOUNT"
    Public TODATETIME As String = "TODATETIME"
End Module
End Namespace

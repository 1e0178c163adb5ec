' Composite format strings for String.Format that render a date, a date with time, or a 24-hour
' time.
Namespace Constants
Public Module DateFormats
    Public Property Default_Report_Date As String = "{0:ddd dd MMM yyyy}"
    Public Property Default_Report_DateTime As String = "{0:ddd dd MMM yyyy HH:mm}"
    Public Property Default_Report_Time As String = "{0:HH\:mm}"
End Module
End Namespace

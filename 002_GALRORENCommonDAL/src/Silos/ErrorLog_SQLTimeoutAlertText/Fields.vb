' Six public string fields, each holding text identical to its own name, so callers can refer to
' these names without literals.
Namespace Silos.ErrorLog_SQLTimeoutAlertText
Public Module Fields
    Public ALERTEMAILADDRESS As String = "ALERTEMAILADDRESS"
    Public FROMDATETIME As String = "FROMDATETIME"
    Public ISALERT As String = "ISALERT"
    Public TIMEOUTALERTTEXT As String = "TIMEOUTALERTTEXT"
    Public TODATETIME As String = "TODATETIME"
    Public ISELEVATE As String = "ISELEVATE"
End Module
End Namespace

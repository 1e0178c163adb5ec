' Column names returned by usp_GetApprovalMethod; ApplyLinq reads ISNOTWEB from each row when
' filtering.
Namespace Silos.ApprovalMethod
Public Module Fields
    '----------------------------------------------------------------------------------------------------
    'Fields of procedure usp_GetApprovalMethod
    Public APPROVALMETHODID As String = "APPROVALMETHODID"
    Public APPROVALMETHODNAME As String = "APPROVALMETHODNAME"
    Public ISEMAIL As String = "ISEMAIL"
    Public ISNOTWEB As String = "ISNOTWEB"

End Module
End Namespace

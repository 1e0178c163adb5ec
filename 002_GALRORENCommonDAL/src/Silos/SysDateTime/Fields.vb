' Names the single SYSDATETIME result column as a public field that can be reassigned.
Namespace Silos.SysDateTime
    Public Module Fields
        Public SYSDATETIME As String = "SYSDATETIME"
    End Module
End Namespace

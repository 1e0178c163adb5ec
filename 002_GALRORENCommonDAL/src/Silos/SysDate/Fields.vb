' Names the single SYSDATE result column as a public field that can be reassigned.
Namespace Silos.SysDate
    Public Module Fields
        Public SYSDATE As String = "SYSDATE"
    End Module
End Namespace

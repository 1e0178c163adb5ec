Namespace Silos.ReturnReason
    ''' <summary>
    ''' Each member's value is its own name as text, so other code can refer to these field names
    ''' through the module instead of literals.
    ''' </summary>
    Public Module Fields
        Public ISACTIVE As String = "ISACTIVE"

        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"

        Public RETURNREASONID As String = "RETURNREASONID"

        Public RETURNREASONNAME As String = "RETURNREASONNAME"

        Public ISNOTUNKNOWN As String = "ISNOTUNKNOWN"

    End Module
End Namespace

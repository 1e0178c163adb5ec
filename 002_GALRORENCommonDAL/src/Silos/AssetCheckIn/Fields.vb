' String constants for column names; each value is spelled the same as its field name.
Namespace Silos.AssetCheckIn
    Public Module Fields
        ' Fields
        Public ASSETCHECKINID As String = "ASSETCHECKINID"
        Public ERRORMESSAGE As String = "ERRORMESSAGE"
        Public LANENO As String = "LANENO"
        Public WARNINGMESSAGE As String = "WARNINGMESSAGE"
    End Module
End Namespace

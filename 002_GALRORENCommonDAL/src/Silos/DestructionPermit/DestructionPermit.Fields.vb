' Column names of the destruction permit result, each field holding its own name as text.
Namespace Silos.DestructionPermit
    Public Module Fields
        Public DESTRUCTIONPERMITID As String = "DESTRUCTIONPERMITID"
        Public FROMDATE As String = "FROMDATE"
        Public ISWEEE As String = "ISWEEE"
        Public PERMITNO As String = "PERMITNO"
        Public TODATE As String = "TODATE"
    End Module
End Namespace

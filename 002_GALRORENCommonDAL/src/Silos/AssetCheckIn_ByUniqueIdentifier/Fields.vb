' Names the lookup's result columns as module-level strings, so rows can be read by field name
' rather than repeated literals.
Namespace Silos.AssetCheckIn_ByUniqueIdentifier
    Public Module Fields
        Public ASSETCHECKINID As String = "ASSETCHECKINID"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public UNIQUEIDENTIFIER As String = "UNIQUEIDENTIFIER"
        Public ISCOMPLETE As String = "ISCOMPLETE"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
    End Module
End Namespace

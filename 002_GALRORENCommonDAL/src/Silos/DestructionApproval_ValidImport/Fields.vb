' Column name strings for the valid import data; each value equals its member name.
Namespace Silos.DestructionApproval_ValidImport
    Public Module Fields
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DESTRUCTIONAPPROVALIMPORTID As String = "DESTRUCTIONAPPROVALIMPORTID"
        Public ROWNO As String = "ROWNO"
    End Module

End Namespace

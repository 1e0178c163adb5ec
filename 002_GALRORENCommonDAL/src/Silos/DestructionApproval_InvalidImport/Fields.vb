' Column name strings for the invalid import data, each value spelled the same as its member, so
' code can index rows without literal names.
Namespace Silos.DestructionApproval_InvalidImport
    Public Module Fields
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public DESTRUCTIONAPPROVALIMPORTID As String = "DESTRUCTIONAPPROVALIMPORTID"
        Public ERRORMESSAGE As String = "ERRORMESSAGE"
        Public ROWNO As String = "ROWNO"
        Public SHORTERRORMESSAGE As String = "SHORTERRORMESSAGE"
    End Module

End Namespace

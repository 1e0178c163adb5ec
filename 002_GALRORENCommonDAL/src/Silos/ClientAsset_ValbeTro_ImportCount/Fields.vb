' Four string fields, each holding its own name; they are variables, not Const, so they can be
' reassigned.
Namespace Silos.ClientAsset_ValbeTro_ImportCount
Public Module Fields
    Public ADDCOUNT As String = "ADDCOUNT"
    Public INVALIDCOUNT As String = "INVALIDCOUNT"
    Public UPDATECOUNT As String = "UPDATECOUNT"
    Public DELETECOUNT As String = "DELETECOUNT"
End Module
End Namespace

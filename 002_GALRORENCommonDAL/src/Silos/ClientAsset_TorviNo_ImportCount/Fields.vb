' String fields, each holding its own name; they are variables rather than Const, so they can be
' reassigned.
Namespace Silos.ClientAsset_TorviNo_ImportCount
Public Module Fields
    Public ADDCOUNT As String = "ADDCOUNT"
    Public DELETECOUNT As String = "DELETECOUNT"
    Public UPDATECOUNT As String = "UPDATECOUNT"
End Module
End Namespace

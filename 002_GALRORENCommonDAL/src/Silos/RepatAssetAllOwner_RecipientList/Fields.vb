' Recipient-list column names; ApplyLinq filters rows on ISEXTERNAL.
Namespace Silos.RepatAssetAllOwner_RecipientList
Public Module Fields
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISBCC As String = "ISBCC"
    Public ISCC As String = "ISCC"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public ISEXTERNAL As String = "ISEXTERNAL"
End Module
End Namespace

' Column names of the rows the statement approval contact list returns, held as public fields any
' code can reassign.
Namespace Silos.Contact_StatementApprovalContactList

    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CONTACTNAME As String = "CONTACTNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISCC As String = "ISCC"
        Public ISSTATEMENTAPPROVALEXCEEDED As String = "ISSTATEMENTAPPROVALEXCEEDED"
    End Module

End Namespace

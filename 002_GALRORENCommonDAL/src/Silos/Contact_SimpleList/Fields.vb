' Column names of the rows the contact simple list returns.
Namespace Silos.Contact_SimpleList

    Public Module Fields
        Public CONTACTID As String = "CONTACTID"
        Public CONTACTNAME As String = "CONTACTNAME"
        ''' <summary>
        ''' ApplyLinq filters by this and the next column; a name missing from the table throws
        ''' there.
        ''' </summary>
        Public ISACTIVE As String = "ISACTIVE"
        Public ISSTATEMENTAPPROVALRECIPIENT As String = "ISSTATEMENTAPPROVALRECIPIENT"
        Public CLIENTID As String = "CLIENTID"
    End Module

End Namespace

' Gives name strings, each equal to its field name, for looking up recipient list fields.
Namespace Silos.SalesOrder_ConsignmentRecipientList
Public Module Fields

    Public DISPLAYNAME As String = "DISPLAYNAME"

    Public EMAILADDRESS As String = "EMAILADDRESS"

    Public ISCC As String = "ISCC"

    Public SALESORDERID As String = "SALESORDERID"

End Module

End Namespace

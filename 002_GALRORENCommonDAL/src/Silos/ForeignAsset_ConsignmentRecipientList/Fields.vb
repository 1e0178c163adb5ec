' Column names in the consignment recipient list result, used to read DataRow fields by name.
Namespace Silos.ForeignAsset_ConsignmentRecipientList

  Public Module Fields

    Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISBCC As String = "ISBCC"
    Public ISCC As String = "ISCC"
    ''' <summary>
    ''' ApplyLinq reads this column as a Boolean row filter.
    ''' </summary>
    Public ISEXTERNAL As String = "ISEXTERNAL"
  End Module

End Namespace

' Holds the address column names as public string fields, each set to text identical to its own
' field name.
Namespace Silos.Address

  Public Module Fields

    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    Public ADDRESSID As String = "ADDRESSID"
    Public COUNTY As String = "COUNTY"
    Public POSTCODE As String = "POSTCODE"
    Public POSTCODEURL As String = "POSTCODEURL"
    Public SHORTADDRESS As String = "SHORTADDRESS"
    Public TOWN As String = "TOWN"

  End Module

End Namespace

' Names the sales-order address columns as public strings equal to their field names.
Namespace Silos.Address_BySalesOrderID

  Public Module Fields

    Public ADDRESSID As String = "ADDRESSID"
    Public CLIENTID As String = "CLIENTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public SHORTADDRESSTEXT As String = "SHORTADDRESSTEXT"

  End Module

End Namespace

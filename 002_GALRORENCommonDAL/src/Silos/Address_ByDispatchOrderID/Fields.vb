' Names four result columns as public string fields whose text matches each field's name.
Namespace Silos.Address_ByDispatchOrderID

  Public Module Fields

    Public ADDRESSID As String = "ADDRESSID"
    Public CLIENTID As String = "CLIENTID"
    Public DISPATCHORDERID As String = "DISPATCHORDERID"
    Public SHORTADDRESSTEXT As String = "SHORTADDRESSTEXT"

  End Module

End Namespace
